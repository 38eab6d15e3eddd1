Option Explicit On
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports My.Resources

Namespace MAP
Partial Public Class frmRegistration
    Inherits DXWindow

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows a product key made of the first seven digits of MashineSerialNumber XORed with a fixed
    ''' constant plus a "-2" suffix, and fills in the saved owner and key when text_out already
    ''' accepts them.
    ''' </summary>
    Private Sub frmRegistration_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        txtVersion.Text = String.Format("{0}{1}{2} {3}{1}", My.Application.Info.ProductName, vbTab, CommonTranslator.Build, My.Application.Info.Version.ToString)
        Dim hash_os, hash_from_file, result_hash As Long

        hash_os = 6335737
        hash_from_file = Val(Microsoft.VisualBasic.Left(Trim(Str(System.Math.Abs(MashineSerialNumber("c:\")))), 7))
        result_hash = hash_os Xor hash_from_file
        'серийный номер компа
        Me.txtProductKey.Text = Trim(Str(result_hash)) & "-" & CStr(2)

        If text_out() Then
            txtLicenseOwner.Text = My.Settings.LicenseOwner
            txtRegistrationKey.Text = My.Settings.AnswerKey
        End If
    End Sub

    Private Sub btnRegister_Click(sender As Object, e As RoutedEventArgs) Handles btnRegister.Click
        Try
            ' An empty owner name stops registration before the stored key is touched.
            If txtLicenseOwner.Text.IsNullOrEmpty Then
                DXMessageBox.Show(CommonTranslator.msgInvalidLicenseOwnerName)
                Exit Sub
            End If
            ' text_out reads the key from My.Settings, so the entered text is stored there before
            ' checking; on failure it stays assigned, and only the success path calls Save.
            My.Settings.AnswerKey = txtRegistrationKey.Text
            If text_out() Then
                My.Settings.LicenseOwner = txtLicenseOwner.Text
                DXMessageBox.Show(CommonTranslator.msgRegistered)
                My.Settings.Save()
                Me.Close()
            Else
                DXMessageBox.Show(CommonTranslator.msgRegistrationFail)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

    Private Sub btnCopyKey_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyKey.Click
        ' Copies the product key built in the Loaded handler.
        Clipboard.SetText(Me.txtProductKey.Text)
    End Sub

    Private Sub btnPastKey_Click(sender As Object, e As RoutedEventArgs) Handles btnPastKey.Click
        ' Pastes only non-empty clipboard text, otherwise leaving the current key.
        If Clipboard.GetText().IsNotNullOrEmpty Then
            Me.txtRegistrationKey.Text = Clipboard.GetText()
        End If
    End Sub

    ''' <summary>
    ''' Opens the vendor's site in the default browser.
    ''' </summary>
    Private Sub btnSite_Click(sender As Object, e As RoutedEventArgs) Handles btnSite.Click
        Process.Start("http://vendor.example")
    End Sub

    Private Sub btnGetRegistrationKey_Click(sender As Object, e As RoutedEventArgs) Handles btnGetRegistrationKey.Click
        Process.Start("http://vendor.example/shop/")
    End Sub

    ''' <summary>
    ''' Closes without calling Save, so a key assigned by a failed attempt is not persisted here.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
End Namespace
