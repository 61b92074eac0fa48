''' <summary>
''' Holds program-wide shared values: a session object, fixed application identity constants, and
''' alert box colours.
''' </summary>
Module Variaveis

    ''' <summary>
    ''' Not initialised here, so it stays Nothing until some code assigns it.
    ''' </summary>
    Public mySession As cl_sessao

    Public Const sNomeAplicacao As String = "MapaCCL50"
    Public Const iNumeroAplicacao As Integer = 28

    Public myboxAlertBackColor As Color = System.Drawing.Color.FromArgb(0, 115, 198)
    Public myboxAlertForeColor As Color = Color.White

End Module
