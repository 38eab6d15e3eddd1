' Converts values read from database rows into typed values, turning DBNull into a fixed fallback
' for each type.
Namespace MAP
	Public Class OleDbUtils
#Region "ToXXX"

		''' <summary>
		''' Non-DBNull values go through VB conversion, so a value that cannot be converted throws
		''' instead of falling back.
		''' </summary>
		Public Shared Function ToDouble(ByVal InValue As Object) As Double
			If IsDBNull(InValue) Then
				Return 0
			Else
				Return CDbl(InValue)
			End If
		End Function

		Public Shared Function ToInteger(ByVal InValue As Object) As Integer
			If IsDBNull(InValue) Then
				Return 0
			Else
				Return CInt(InValue)
			End If
		End Function

		''' <summary>
		''' DBNull becomes today's date at midnight, so the result depends on when it is read.
		''' </summary>
		Public Shared Function ToDate(ByVal InValue As Object) As Date
			If IsDBNull(InValue) Then
				Return Now.Date
			Else
				Return CDate(InValue)
			End If
		End Function

		Public Shared Function ToBoolean(ByVal InValue As Object) As Boolean
			If IsDBNull(InValue) Then
				Return False
			Else
				Return CBool(InValue)
			End If
		End Function

		Public Shared Function ToStr(ByVal InValue As Object) As String
			If IsDBNull(InValue) Then
				Return ""
			Else
				Return CStr(InValue)
			End If
		End Function

        ''' <summary>
        ''' Unlike the other converters, DBNull yields Nothing here, so callers must check the array
        ''' before use.
        ''' </summary>
        Public Shared Function ToByteArray(ByVal InValue As Object) As Byte()
            If IsDBNull(InValue) Then
                Return Nothing
            Else
                Return CType(InValue, Byte())
            End If

        End Function

#End Region
    End Class
End Namespace
