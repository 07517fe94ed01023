' Restores data by decrypting the file named in TextBox2 over bin\data.mdb under the project path,
' then reports through Tsxx.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

   Public Sub Click_1a5ac969(ByVal e As Foxtable.ControlEventArgs)

      Dim DBPath As String = Foxtable.GlobalProperties.ProjectPath & "bin\data.mdb"
      Dim Path As String = e.Form.Controls("TextBox2").value
      ' An empty path does nothing.
      If Path <> "" Then


         EncryptFunction.DecryptFile(Path, DBPath, "YOUR_BACKUP_ENCRYPTION_KEY")     '解密
         Foxtable.GlobalProperties.Vars.Var("Message") = "数据恢复完毕!"
         Foxtable.GlobalProperties.Forms("Tsxx").Show(Int32.MaxValue)

      End If


   End Sub

End Module
