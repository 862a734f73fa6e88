Namespace My
  ''' <summary>
  ''' The program's start (StartupObject): the compiler adds Sub Main, which runs this application
  ''' with mainform as its main form.
  ''' </summary>
  Partial Friend Class MyApplication
    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = New Global.TroubleShooter.mainform
    End Sub
  End Class
End Namespace
