''' <summary>
''' Collects a serial number and product ID and pairs them with a version taken from a fixed string;
''' OK passes all three to LicDisk1.SetLicense and closes the form only when that returns True,
''' while the product ID box rejects letter and digit keys outside an allowed set.
''' </summary>
Public Class FrmProdID

    Private Sub ProdID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        txtVersion.Text = ""

        ' Keeps the first five characters, "7.15 ", then trims to "7.15".
        txtVersion.Text = "7.15 - 05/14/13".Substring(0, 5).Trim

    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' On a False result the form stays open with its entries unchanged.
        If LicDisk1.SetLicense(txtVersion.Text, txtSerNum.Text, txtProdID.Text) Then

            MsgBox("Product ID accepted." & vbNewLine & vbNewLine & "License has been updated.")
            Me.Close()

        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    Private Sub txtProdID_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProdID.KeyDown

        Dim Char1 As Char = ChrW(e.KeyCode)

        ' Non-alphanumeric keys such as Backspace and arrows skip the check and pass through.
        If (Char1 >= "0" And Char1 <= "9") Or (Char1 >= "A" And Char1 <= "Z") Then

            ' Pressing 0, 1, I, L, O or Q finds no match, so the key beeps and is suppressed.
            If InStr("23456789ABCDEFGHJKMNPRSTUVWXYZ", Char1, CompareMethod.Binary) = 0 Then

                Beep()

                e.Handled = True
                e.SuppressKeyPress = True

            End If

        End If

    End Sub
End Class
