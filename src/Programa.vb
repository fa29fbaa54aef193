Module Programa
    ''' <summary>
    ''' Opens FrmImportar, or the screen named by the first argument: FrmImportar_B or
    ''' FrmParametros_B.
    ''' </summary>
    Sub Main(ByVal args() As String)
        mySession.ConnectionString = Configuration.ConfigurationManager.ConnectionStrings("calvitor").ConnectionString
        Select Case If(args.Length > 0, args(0), "")
            Case "FrmImportar_B"
                System.Windows.Forms.Application.Run(New FrmImportar_B)
            Case "FrmParametros_B"
                System.Windows.Forms.Application.Run(New FrmParametros_B)
            Case Else
                System.Windows.Forms.Application.Run(New FrmImportar)
        End Select
    End Sub
End Module
