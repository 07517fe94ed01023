' Backs up bin\data.mdb by encrypting it into the folder named in TextBox1, then reports through
' Tsxx.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_ecc4f0e0(ByVal e As Foxtable.ControlEventArgs)

        Dim DBPath As String = Foxtable.GlobalProperties.ProjectPath & "bin\data.mdb"
        Dim Outpath As String
        Dim Path As String = e.Form.Controls("TextBox1").value
        If Path <> "" Then


            ' The name is a yyyyMMddHHmmss stamp followed by data.bak, so backups differ unless
            ' made within one second.
            Outpath = Path & "\" & Format(DateTime.Now, "yyyyMMddHHmmss") & "data.bak"

            EncryptFunction.EncryptFile(DBPath, Outpath, "YOUR_BACKUP_ENCRYPTION_KEY")     '加密
            Foxtable.GlobalProperties.Vars.Var("Message") = "数据备份完毕!"
            Foxtable.GlobalProperties.Forms("Tsxx").Show(Int32.MaxValue)

        End If

    End Sub

End Module
