' Holds a colour as three byte channels with value equality and a WPF Color view. Channels are
' clamped when built from integers, and equality, hashing and the WPF view all read the channels
' through the same three properties.
Namespace MAP
    Public Structure RGB
        Private m_red As Byte
        Private m_green As Byte
        Private m_blue As Byte
        ''' <summary>
        ''' Never assigned, so it holds the structure's default value.
        ''' </summary>
        Public Shared ReadOnly Empty As RGB
        Public Shared Operator =(ByVal item1 As RGB, ByVal item2 As RGB) As Boolean
            ' Colours are equal only when all three channels match.
            If Not item1.Red = item2.Red OrElse Not item1.Green = item2.Green OrElse Not item1.Blue = item2.Blue Then
                Return False
            End If
            Return True
        End Operator
        Public Shared Operator <>(ByVal item1 As RGB, ByVal item2 As RGB) As Boolean
            If Not item1.Red <> item2.Red AndAlso Not item1.Green <> item2.Green AndAlso Not item1.Blue <> item2.Blue Then
                Return False
            End If
            Return True
        End Operator
        Public Property Red() As Byte
            Get
                Return m_red
            End Get
            Set(ByVal Value As Byte)
                m_red = CByte(If(Value <= 255, If(Value >= 0, Value, 0), 255))
            End Set
        End Property
        Public Property Green() As Byte
            Get
                Return m_green
            End Get
            Set(ByVal Value As Byte)
                m_green = CByte(If(Value <= 255, If(Value >= 0, Value, 0), 255))
            End Set
        End Property
        Public Property Blue() As Byte
            Get
                Return m_blue
            End Get
            Set(ByVal Value As Byte)
                m_blue = CByte(If(Value <= 255, If(Value >= 0, Value, 0), 255))
            End Set
        End Property
        ''' <summary>
        ''' Out-of-range inputs are clamped rather than rejected, e.g. (300, -5, 128) becomes (255,
        ''' 0, 128).
        ''' </summary>
        Public Sub New(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)

            m_red = CByte(If(R > 255, 255, If(R < 0, 0, R)))
            m_green = CByte(If(G > 255, 255, If(G < 0, 0, G)))
            m_blue = CByte(If(B > 255, 255, If(B < 0, 0, B)))
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            ' An exact type check, so a boxed value of any other type is never equal, even with
            ' matching channels.
            If (obj Is Nothing) OrElse (GetType(RGB) IsNot obj.GetType) Then
                Return False
            End If
            Return Me = DirectCast(obj, RGB)
        End Function
        Public Overrides Function GetHashCode() As Integer
            ' The XOR ignores channel order, so (1, 2, 3) and (3, 2, 1) hash alike while Equals
            ' still separates them.
            Return [Red].GetHashCode Xor Green.GetHashCode Xor Blue.GetHashCode
        End Function

        Public ReadOnly Property RGBColor() As Windows.Media.Color
            Get
                ' Alpha is fixed at 196 of 255, so every colour drawn this way is partly
                ' transparent.
                Return System.Windows.Media.Color.FromArgb(CByte(196), Red, Green, Blue)
            End Get
        End Property

    End Structure
End Namespace
