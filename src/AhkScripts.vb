' Builds AutoHotkey v2 script text that drives the Secção Central desktop program (and, in one
' case, a Gestão Processual Secretaria window) and runs it with a bundled AutoHotkey executable.
' Public members return whole scripts as strings. ExecuteScript or ExecuteScriptAsync calls
' Initialize, writes the text to a uniquely named .ahk file in TempPath, and waits for the process
' to exit or time out. Scripts exchange data with the host through the clipboard, which they read
' as input and often overwrite as output, and through status and result files they append to.
' Initialize copies Acc.ahk and UIA.ahk into TempPath before each run so the scripts' #include
' lines resolve there; Cleanup removes that folder.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading

''' <summary>
''' Holds only Shared members. Its only state is the read-only paths below, which are computed once,
''' when the class is first used.
''' </summary>
Public Class AhkScripts
    ''' <summary>
    ''' Resolved from the running assembly's folder, so the executable and both libraries must sit
    ''' under bin\Resources beside it. Initialize creates this folder if it is absent, but then
    ''' still fails because the files are not in it.
    ''' </summary>
    Private Shared ReadOnly ResourcesPath As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "bin", "Resources")
    Private Shared ReadOnly AhkExeName As String = "AutoHotkey64.exe"
    ''' <summary>
    ''' Full path of the interpreter that ExecuteScriptAsync launches. It is built from the same two
    ''' fields that Initialize and VerifyRequiredFiles check, so the three stay in step if
    ''' AhkExeName changes.
    ''' </summary>
    Private Shared ReadOnly AhkExePath As String = Path.Combine(ResourcesPath, AhkExeName)
    ''' <summary>
    ''' Working folder for generated .ahk files and the library copies. Cleanup deletes it
    ''' wholesale, so nothing that must outlive a run belongs here.
    ''' </summary>
    Private Shared ReadOnly TempPath As String = Path.Combine(Path.GetTempPath(), "OJTools_AHK_Scripts")
    ''' <summary>
    ''' Bare file names. The scripts use them in #include lines, and Initialize copies files of
    ''' these names from ResourcesPath into TempPath.
    ''' </summary>
    Private Shared ReadOnly AccLibName As String = "Acc.ahk"
    Private Shared ReadOnly UiaLibName As String = "UIA.ahk"

    ''' <summary>
    ''' Evaluated on every call, so each script getter embeds InstallationManager.TempPath as it is
    ''' at the moment the script text is built, not as it was when this class loaded.
    ''' </summary>
    Private Shared Function GetAhkTempPath() As String
        ' This is InstallationManager's temp folder, not the TempPath field of this class. All
        ' status and REG files written by the scripts land here (ahk_result.txt goes to the
        ' avulsos folder that ProcessingForm reads), and Cleanup does not touch them.
        ' Backslashes are doubled before the path is placed inside generated AHK string
        ' literals, and the scripts join file names with "\\" to match.
        Return InstallationManager.TempPath.Replace("\", "\\")
    End Function

    ''' <summary>
    ''' Returns an AHK fragment that first waits for the file selection (WaitForSelectedFile), then
    ''' polls the Tipo Documento list for an item whose Name equals nome exactly, including case,
    ''' since AHK's == is case-sensitive. The list is re-read up to 20 times with 250 ms pauses,
    ''' about 5 s in all. UIA errors inside a pass are swallowed, so a list that is not yet
    ''' populated just counts as a miss. On a match the item is clicked. Otherwise the user sees the
    ''' number of items read in the last pass and the script exits with code 1.
    ''' </summary>
    Private Shared Function SelectTipoDocumento(nome As String, indent As String) As String
        ' indent is prefixed to every generated line so the fragment can sit inside an if block of
        ' the calling script: callers pass "" at top level or four spaces inside a block. nome is
        ' spliced verbatim into two double-quoted AHK literals, so it must not contain a double
        ' quote.
        Return WaitForSelectedFile(indent) &
               indent & "tipoDocumento := """"" & vbCrLf &
               indent & "itensLidos := 0" & vbCrLf &
               indent & "Loop 20 {" & vbCrLf &
               indent & "    try {" & vbCrLf &
               indent & "        SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
               indent & "        for item in SecCentralEl.ElementFromPath(""Y/Y38"").FindElements({Type:""ListItem""}, 2) {" & vbCrLf &
               indent & "            itensLidos := A_Index" & vbCrLf &
               indent & "            itemName := """"" & vbCrLf &
               indent & "            try itemName := item.Name" & vbCrLf &
               indent & "            if (itemName == """ & nome & """) {" & vbCrLf &
               indent & "                tipoDocumento := item" & vbCrLf &
               indent & "                break" & vbCrLf &
               indent & "            }" & vbCrLf &
               indent & "        }" & vbCrLf &
               indent & "    }" & vbCrLf &
               indent & "    if IsObject(tipoDocumento)" & vbCrLf &
               indent & "        break" & vbCrLf &
               indent & "    Sleep(250)" & vbCrLf &
               indent & "}" & vbCrLf &
               indent & "if !IsObject(tipoDocumento) {" & vbCrLf &
               indent & "    MsgBox('O tipo de documento """ & nome & """ não foi encontrado na lista Tipo Documento (' itensLidos ' itens lidos). Selecione o tipo manualmente e conclua o envio.')" & vbCrLf &
               indent & "    ExitApp(1)" & vbCrLf &
               indent & "}" & vbCrLf &
               indent & "tipoDocumento.Click()" & vbCrLf
    End Function

    ' Waits up to 10 s for Secção Central to confirm a file was actually selected in
    ' the Upload dialog before any subsequent UIA call runs — avoids racing the dialog.
    Private Shared Function WaitForSelectedFile(indent As String) As String
        ' Loop 40 with Sleep(250) gives the roughly 10 s bound. The loop ends early only when both
        ' values read back non-empty and the size value is not the string "0". Reaching the bound
        ' is not treated as an error: the fragment falls through to the final 500 ms pause and the
        ' caller's next step runs anyway. docPath and docSize are reset at the top of each pass,
        ' so a value from an earlier pass cannot satisfy the test after a failed read.
        Return indent & "Loop 40 {" & vbCrLf &
               indent & "    docPath := """", docSize := """"" & vbCrLf &
               indent & "    try {" & vbCrLf &
               indent & "        SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
               indent & "        docPath := SecCentralEl.ElementFromPath(""Y/Y4/"").Value" & vbCrLf &
               indent & "        docSize := SecCentralEl.ElementFromPath(""Y/Y4"").Value" & vbCrLf &
               indent & "    }" & vbCrLf &
               indent & "    if (docPath != """" && docSize != """" && docSize != ""0"")" & vbCrLf &
               indent & "        break" & vbCrLf &
               indent & "    Sleep(250)" & vbCrLf &
               indent & "}" & vbCrLf &
               indent & "Sleep(500)" & vbCrLf
    End Function
    ''' <summary>
    ''' Shared preamble. It requires AutoHotkey v2, makes a second launch of the same script file
    ''' replace the first instead of prompting, hides the tray icon, and installs an OnError
    ''' callback that returns -1 for every error.
    ''' </summary>
    Private Shared ReadOnly Property AhkHeader As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
                "#SingleInstance Force" & vbCrLf &
                "#NoTrayIcon" & vbCrLf &
                "; Suppress all error dialogs" & vbCrLf &
                "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf
        End Get
    End Property

    ''' <summary>
    ''' Reads one field of the Secção Central window through the Acc index chain in
    ''' GetTextFromControl, places it on the clipboard, and appends "Completed" to status_nuipc.txt.
    ''' Only the chain oWin[4][1][4][11][2] is walked; the accPath string passed in the call is
    ''' never read, so retargeting means editing the chain. If the window or any step is missing,
    ''' the function returns an empty string, which still replaces the clipboard. The status file is
    ''' written either way.
    ''' </summary>
    Public Shared ReadOnly Property ScNuipc As String
        Get
            ' Doubled quotes are VB escaping and become single quotes in the script. The "\\"
            ' separator is copied through as two backslashes, matching the doubling done by
            ' GetAhkTempPath.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
                "#SingleInstance Force" & vbCrLf &
                "#NoTrayIcon" & vbCrLf &
                "#include " & AccLibName & vbCrLf &
                "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
                "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
                "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
                "    if (!IsObject(oWin)) {" & vbCrLf &
                "        return" & vbCrLf &
                "    }" & vbCrLf &
                "    oControl := oWin[4][1][4][11][2]" & vbCrLf &
                "    if (!IsObject(oControl)) {" & vbCrLf &
                "        return" & vbCrLf &
                "    }" & vbCrLf &
                "    return oControl.Value" & vbCrLf &
                "}" & vbCrLf & vbCrLf &
                "controlText := GetTextFromControl(""Secção Central"", ""4,1,4,11,2"")" & vbCrLf &
                "A_Clipboard := controlText" & vbCrLf &
                "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_nuipc.txt"")"
        End Get
    End Property

    ''' <summary>
    ''' Same read-to-clipboard pattern as ScNuipc, but it walks oWin[4][3][4][9][2] and signals
    ''' through status_referencia.txt. FileAppend adds to an existing file, so the file holds just
    ''' "Completed" only if it did not exist before the run.
    ''' </summary>
    Public Shared ReadOnly Property ScReferencia As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
                "#SingleInstance Force" & vbCrLf &
                "#NoTrayIcon" & vbCrLf &
                "#include " & AccLibName & vbCrLf &
                "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
                "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
                "    if (!IsObject(oWin)) {" & vbCrLf &
                "        return" & vbCrLf &
                "    }" & vbCrLf &
                "    oControl := oWin[4][3][4][9][2]" & vbCrLf &
                "    if (!IsObject(oControl)) {" & vbCrLf &
                "        return" & vbCrLf &
                "    }" & vbCrLf &
                "    return oControl.Value" & vbCrLf &
                "}" & vbCrLf & vbCrLf &
               "controlText := GetTextFromControl(""Secção Central"", ""4,3,4,9,2"")" & vbCrLf &
                "A_Clipboard := controlText" & vbCrLf &
                "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_referencia.txt"")"
        End Get
    End Property

    ''' <summary>
    ''' Sets the Tipo Papel combo to the current clipboard text. The steps run in order: find a
    ''' window titled Secção Central, activate it, wait 200 ms and confirm it is active, get the
    ''' ThunderRT6ComboBox10 handle, then write the value through UIA and press Enter to commit it.
    ''' Each failure shows a Portuguese message and exits with code 1. The try/catch turns a UIA
    ''' exception into a message that carries err.Message. No status file is written, so the exit
    ''' and any message box are its only outward signals.
    ''' </summary>
    Public Shared ReadOnly Property ScTipoPapel As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
                "#SingleInstance Force" & vbCrLf &
                "#NoTrayIcon" & vbCrLf &
                "OnError((exception, mode) => -1)" & vbCrLf &
                "#include " & UiaLibName & vbCrLf & vbCrLf &
                "try {" & vbCrLf &
                "    windowID := WinExist(""Secção Central"")" & vbCrLf &
                "    if !windowID {" & vbCrLf &
                "        MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
                "        ExitApp(1)" & vbCrLf &
                "    }" & vbCrLf &
                "    WinActivate(windowID)" & vbCrLf &
                "    Sleep(200)" & vbCrLf & vbCrLf &
                "    if (!WinActive(""Secção Central"")) {" & vbCrLf &
                "        MsgBox(""Não foi possível ativar a janela Secção Central."")" & vbCrLf &
                "        ExitApp(1)" & vbCrLf &
                "    }" & vbCrLf & vbCrLf &
                "    comboHwnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_exe SecCentral.exe"")" & vbCrLf &
                "    if (!comboHwnd) {" & vbCrLf &
                "        MsgBox(""Não foi possível encontrar o controle Tipo Papel."")" & vbCrLf &
                "        ExitApp(1)" & vbCrLf &
                "    }" & vbCrLf & vbCrLf &
                "    SecCentralEl := UIA.ElementFromHandle(comboHwnd)" & vbCrLf &
                "    SecCentralEl.Value := A_Clipboard" & vbCrLf &
                "    Sleep(250)" & vbCrLf &
                "    Send(""{Enter}"")" & vbCrLf &
                "} catch as err {" & vbCrLf &
                "    MsgBox(""Erro ao definir Tipo Papel: "" . err.Message)" & vbCrLf &
                "    ExitApp(1)" & vbCrLf &
                "}"
        End Get
    End Property

    ''' <summary>
    ''' Clears the clipboard, then reads oWin[4][1][4][4][4][1]. If that yields text, the text goes
    ''' to the clipboard and the text itself is appended to status_SCMagistrado.txt. If it is empty,
    ''' a second chain that differs only at the fourth index ([5] instead of [4]) is tried. Its
    ''' result, possibly empty, goes to the clipboard, and the status file gets "Completed" instead.
    ''' A reader of that status file therefore sees either the value or the marker, depending on
    ''' which branch ran.
    ''' </summary>
    Public Shared ReadOnly Property ScMagistrado As String
        Get
            ' The else branch defines GetTextFromControl1 with the alternate chain. Like
            ' GetTextFromControl, it ignores its accPath argument.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
                 "#SingleInstance Force" & vbCrLf &
                 "#NoTrayIcon" & vbCrLf &
                 "#include " & AccLibName & vbCrLf &
                 "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
                 "A_Clipboard := """"" & vbCrLf & vbCrLf &
                 "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
                 "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
                 "    if (!IsObject(oWin)) {" & vbCrLf &
                 "        return" & vbCrLf &
                 "    }" & vbCrLf &
                 "    oControl := oWin[4][1][4][4][4][1]" & vbCrLf &
                 "    if (!IsObject(oControl)) {" & vbCrLf &
                 "        return" & vbCrLf &
                 "    }" & vbCrLf &
                 "    return oControl.Value" & vbCrLf &
                 "}" & vbCrLf & vbCrLf &
                 "controlText := GetTextFromControl(""Secção Central"", ""4,1,4,4,4,1"")" & vbCrLf &
                 "if (controlText != """") {" & vbCrLf &
                 "    A_Clipboard := controlText" & vbCrLf &
                 "    FileAppend(controlText, """ & GetAhkTempPath() & "\\" & "status_SCMagistrado.txt"")" & vbCrLf &
                 "} else {" & vbCrLf &
                 "    GetTextFromControl1(winTitle, accPath) {" & vbCrLf &
                 "        oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
                 "        if (!IsObject(oWin)) {" & vbCrLf &
                 "            return" & vbCrLf &
                 "        }" & vbCrLf &
                 "        oControl := oWin[4][1][4][5][4][1]" & vbCrLf &
                 "        if (!IsObject(oControl)) {" & vbCrLf &
                 "            return" & vbCrLf &
                 "        }" & vbCrLf &
                 "        return oControl.Value" & vbCrLf &
                 "    }" & vbCrLf & vbCrLf &
                 "    controlText := GetTextFromControl1(""Secção Central"", ""4,1,4,5,4,1"")" & vbCrLf &
                 "    A_Clipboard := controlText" & vbCrLf &
                 "    FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCMagistrado.txt"")" & vbCrLf &
                 "}"
        End Get
    End Property
    ''' <summary>
    ''' nomeCompleto selects how the Unidade Orgânica text read from oWin[4][1][4][12][4][1] is
    ''' copied. True copies it unchanged. False splits it on " - " and, when there are at least
    ''' three parts, copies the second part, a space, and the first character of the third. For
    ''' example, "A1 - Beta Gama - Delta - E" gives parts ["A1","Beta Gama","Delta","E"] and
    ''' clipboard "Beta Gama D". With fewer than three parts, or empty text, the clipboard keeps its
    ''' previous content. "Completed" is appended to status_SCUnidadeOrganicaV1.txt in every case.
    ''' </summary>
    Public Shared Function ScUnidadeOrganica(nomeCompleto As Boolean) As String
        Dim setClipboard As String
        ' The branch is chosen in VB while the script is built, so the generated script contains
        ' only one of the two forms.
        If nomeCompleto Then
            setClipboard = "    A_Clipboard := controlText" & vbCrLf
        Else
            ' These lines are spliced inside the generated if block, which is why each carries a
            ' four-space indent.
            setClipboard =
                "    parts := StrSplit(controlText, "" - "")" & vbCrLf &
                "    if (parts.Length >= 3) {" & vbCrLf &
                "        extractedText := parts[2] . "" "" . SubStr(parts[3], 1, 1)" & vbCrLf &
                "        A_Clipboard := extractedText" & vbCrLf &
                "    }" & vbCrLf
        End If
        ' Unlike ScMagistrado and ScAreaProcessual, this script does not clear the clipboard
        ' first, so the clipboard changes only when setClipboard's assignment actually runs.
        Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf &
               "#include " & AccLibName & vbCrLf & vbCrLf &
               "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
               "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
               "    if (!IsObject(oWin)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    oControl := oWin[4][1][4][12][4][1]" & vbCrLf &
               "    if (!IsObject(oControl)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    return oControl.Value" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "controlText := GetTextFromControl(""Secção Central"", ""4,1,4,12,4,1"")" & vbCrLf &
               "if (controlText != """") {" & vbCrLf &
               setClipboard &
               "}" & vbCrLf &
               "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCUnidadeOrganicaV1.txt"")"
    End Function
    ''' <summary>
    ''' Clears the clipboard, reads oWin[4][3][4][6][4][1], copies the value, and appends
    ''' "Completed" to status_SCAreaProcessual.txt. A missing element leaves the clipboard empty
    ''' rather than holding an earlier value.
    ''' </summary>
    Public Shared ReadOnly Property ScAreaProcessual As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "A_Clipboard := """"" & vbCrLf & vbCrLf &
               "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
               "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
               "    if (!IsObject(oWin)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    oControl := oWin[4][3][4][6][4][1]" & vbCrLf &
               "    if (!IsObject(oControl)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    return oControl.Value" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "controlText := GetTextFromControl(""Secção Central"", ""4,3,4,6,4,1"")" & vbCrLf &
               "A_Clipboard := controlText" & vbCrLf &
               "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCAreaProcessual.txt"")"
        End Get
    End Property

    ''' <summary>
    ''' Same pattern using the eleven-step chain oWin[4][3][4][2][4][1][4][1][4][1][4], which is
    ''' also the chain ScCheckPd uses for the third field of its REG file. It signals through
    ''' status_SCApresentante.txt.
    ''' </summary>
    Public Shared ReadOnly Property ScApresentante As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "A_Clipboard := """"" & vbCrLf & vbCrLf &
               "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
               "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
               "    if (!IsObject(oWin)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    oControl := oWin[4][3][4][2][4][1][4][1][4][1][4]" & vbCrLf &
               "    if (!IsObject(oControl)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    return oControl.Value" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "controlText := GetTextFromControl(""Secção Central"", ""4,3,4,2,4,1,4,1,4,1,4"")" & vbCrLf &
               "A_Clipboard := controlText" & vbCrLf &
               "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCApresentante.txt"")"
        End Get
    End Property

    ''' <summary>
    ''' Same pattern with the chain oWin[4][3][4][4][4][1][4], signalling through
    ''' status_SCObservacoes.txt. The clipboard is cleared first, so a failed read leaves it empty.
    ''' </summary>
    Public Shared ReadOnly Property ScObservacoes As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "A_Clipboard := """"" & vbCrLf & vbCrLf &
               "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
               "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
               "    if (!IsObject(oWin)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    oControl := oWin[4][3][4][4][4][1][4]" & vbCrLf &
               "    if (!IsObject(oControl)) {" & vbCrLf &
               "        return" & vbCrLf &
               "    }" & vbCrLf &
               "    return oControl.Value" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "controlText := GetTextFromControl(""Secção Central"", ""4,3,4,4,4,1,4"")" & vbCrLf &
               "A_Clipboard := controlText" & vbCrLf &
               "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCObservacoes.txt"")"
        End Get
    End Property
    ''' <summary>
    ''' Same pattern with the shorter chain oWin[4][1][4][3][4], signalling through status_SCf7.txt.
    ''' </summary>
    Public Shared ReadOnly Property ScF7 As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
           "A_Clipboard := """"" & vbCrLf & vbCrLf &
           "GetTextFromControl(winTitle, accPath) {" & vbCrLf &
           "    oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
           "    if (!IsObject(oWin)) {" & vbCrLf &
           "        return" & vbCrLf &
           "    }" & vbCrLf &
           "    oControl := oWin[4][1][4][3][4]" & vbCrLf &
           "    if (!IsObject(oControl)) {" & vbCrLf &
           "        return" & vbCrLf &
           "    }" & vbCrLf &
           "    return oControl.Value" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "controlText := GetTextFromControl(""Secção Central"", ""4,1,4,3,4"")" & vbCrLf &
           "A_Clipboard := controlText" & vbCrLf &
           "FileAppend(""Completed"", """ & GetAhkTempPath() & "\\" & "status_SCf7.txt"")"
        End Get
    End Property

    ''' <summary>
    ''' Attaches a file in Secção Central. It sends Ctrl+G, focuses ThunderRT6TextBox9 and presses
    ''' Enter, sends Ctrl+M, and blocks on WinWait for a window titled Upload. That WinWait has no
    ''' timeout, so if Upload never appears the script waits until the host's timeout kills it.
    ''' Next, FindAndClickValue selects the entry whose Value equals the clipboard, the
    ''' SelectTipoDocumento fragment picks "Email", and two UIA paths are clicked 3 s apart. The
    ''' script exits early with code 1 only when no SecCentral.exe window exists or the document
    ''' type is not found.
    ''' </summary>
    Public Shared ReadOnly Property UploadPdf As String
        Get
            ' FindAndClickValue searches all descendants of the WindowsForms child control for
            ' elements whose Value equals targetValue and acts on the first one with Role 29. It
            ' calls DoDefaultAction, pauses 200 ms, then clicks the centre of the element's
            ' location. For x=100, w=50, y=200, h=20, integer division gives the point (125, 210).
            ' It returns true after that first element, and false on an exception or when nothing
            ' qualifies. The caller ignores the result and continues either way.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "#include " & UiaLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
           "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "if !windowID {" & vbCrLf &
           "    MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
           "    ExitApp(1)" & vbCrLf &
           "}" & vbCrLf &
           "WinActivate(windowID)" & vbCrLf & vbCrLf &
           "Send(""^g"")" & vbCrLf &
           "Sleep(1000)" & vbCrLf &
           "ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "Send(""{Enter}"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "Send(""^m"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "WinWait(""Upload"")" & vbCrLf & vbCrLf &
           "FindAndClickValue(targetValue) {" & vbCrLf &
           "    WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
           "    Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
           "    WinActivate(WinTitle)" & vbCrLf &
           "    rootElement := Acc.ElementFromHandle(WinTitle . "" "" . Control)" & vbCrLf &
           "    foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf & vbCrLf &
           "    for each, element in foundElements {" & vbCrLf &
           "        if (element.Role == 29) {" & vbCrLf &
           "            try {" & vbCrLf &
           "                element.DoDefaultAction()" & vbCrLf &
           "                Sleep(200)" & vbCrLf &
           "                location := element.GetLocation()" & vbCrLf &
           "                if (location) {" & vbCrLf &
           "                    x := location.x + (location.w // 2)" & vbCrLf &
           "                    y := location.y + (location.h // 2)" & vbCrLf &
           "                    Click(x, y, 1)" & vbCrLf &
           "                }" & vbCrLf &
           "                return true" & vbCrLf &
           "            } catch as err {" & vbCrLf &
           "                return false" & vbCrLf &
           "            }" & vbCrLf &
           "        }" & vbCrLf &
           "    }" & vbCrLf &
           "    return false" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "FindAndClickValue(A_Clipboard)" & vbCrLf &
           "Sleep(1000)" & vbCrLf & vbCrLf &
           "SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
           SelectTipoDocumento("Email", "") &
           "Sleep(500)" & vbCrLf &
           "SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
           "Sleep(3000)" & vbCrLf &
           "SecCentralEl.ElementFromPath(""c0/"").Click()"
        End Get
    End Property
    ''' <summary>
    ''' Same as UploadPdf except that it skips the Ctrl+G step and starts from focusing
    ''' ThunderRT6TextBox9. The fixed sleeps are the same.
    ''' </summary>
    Public Shared ReadOnly Property UploadPdfD As String
        Get
            ' Edits to FindAndClickValue or the final clicks must be repeated here, in UploadPdf,
            ' and in CustasUploadPdf, because each carries its own copy of that text.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "#include " & UiaLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
           "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "if !windowID {" & vbCrLf &
           "    MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
           "    ExitApp(1)" & vbCrLf &
           "}" & vbCrLf &
           "WinActivate(windowID)" & vbCrLf & vbCrLf &
           "Sleep(1000)" & vbCrLf &
           "ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "Send(""{Enter}"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "Send(""^m"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "WinWait(""Upload"")" & vbCrLf & vbCrLf &
           "FindAndClickValue(targetValue) {" & vbCrLf &
           "    WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
           "    Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
           "    WinActivate(WinTitle)" & vbCrLf &
           "    rootElement := Acc.ElementFromHandle(WinTitle . "" "" . Control)" & vbCrLf &
           "    foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf & vbCrLf &
           "    for each, element in foundElements {" & vbCrLf &
           "        if (element.Role == 29) {" & vbCrLf &
           "            try {" & vbCrLf &
           "                element.DoDefaultAction()" & vbCrLf &
           "                Sleep(200)" & vbCrLf &
           "                location := element.GetLocation()" & vbCrLf &
           "                if (location) {" & vbCrLf &
           "                    x := location.x + (location.w // 2)" & vbCrLf &
           "                    y := location.y + (location.h // 2)" & vbCrLf &
           "                    Click(x, y, 1)" & vbCrLf &
           "                }" & vbCrLf &
           "                return true" & vbCrLf &
           "            } catch as err {" & vbCrLf &
           "                return false" & vbCrLf &
           "            }" & vbCrLf &
           "        }" & vbCrLf &
           "    }" & vbCrLf &
           "    return false" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "FindAndClickValue(A_Clipboard)" & vbCrLf &
           "Sleep(1000)" & vbCrLf & vbCrLf &
           "SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
           SelectTipoDocumento("Email", "") &
           "Sleep(500)" & vbCrLf &
           "SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
           "Sleep(3000)" & vbCrLf &
           "SecCentralEl.ElementFromPath(""c0/"").Click()"
        End Get
    End Property

    ''' <summary>
    ''' Ensures checkbox ThunderRT6CheckBox2 is ticked; the message is sent only when
    ''' ControlGetChecked reports it unchecked. The script then looks up the window again and, only
    ''' if activation succeeds, sends F12, focuses ThunderRT6TextBox4, pastes the clipboard with
    ''' Shift+Insert, and presses Enter. If the window is missing, these steps are skipped and the
    ''' script reaches ExitApp normally. Unlike most scripts here, it has no #SingleInstance
    ''' directive.
    ''' </summary>
    Public Shared ReadOnly Property CustasCheck As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "; Activate SecCentral window" & vbCrLf &
               "if WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    WinActivate()" & vbCrLf & vbCrLf &
               "; Wait a brief moment for the window to activate" & vbCrLf &
               "Sleep(200)" & vbCrLf & vbCrLf &
               "; Check the checkbox state and ensure it's checked" & vbCrLf &
               "if not ControlGetChecked(""ThunderRT6CheckBox2"", ""ahk_exe SecCentral.exe"")" & vbCrLf &
               "{" & vbCrLf &
               "    SendMessage(0x00F1, 1, 0, ""ThunderRT6CheckBox2"", ""ahk_exe SecCentral.exe"")" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "; Store window ID and perform actions if window exists" & vbCrLf &
               "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "if (windowID) " & vbCrLf &
               "{" & vbCrLf &
               "    WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "    if (WinActive(""ahk_id "" windowID)) " & vbCrLf &
               "    {" & vbCrLf &
               "        Sleep(300)" & vbCrLf &
               "        Send(""{F12}"")" & vbCrLf &
               "        Sleep(300)" & vbCrLf &
               "        " & vbCrLf &
               "        ; Focus textbox and paste clipboard content" & vbCrLf &
               "        ControlFocus(""ThunderRT6TextBox4"", ""ahk_id "" windowID)" & vbCrLf &
               "        Sleep(200)" & vbCrLf &
               "        Send(""+{Insert}"")" & vbCrLf &
               "        Sleep(200)" & vbCrLf &
               "        Send(""{Enter}"")" & vbCrLf &
               "    }" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "ExitApp"
        End Get
    End Property
    ''' <summary>
    ''' Pastes the clipboard into ThunderRT6TextBox6 with Ctrl+V and presses Enter, but only when
    ''' the SecCentral.exe window can be activated. Unlike CustasCheck, it sends no key before
    ''' focusing the box and does not pause between focus and paste.
    ''' </summary>
    Public Shared ReadOnly Property CustasApresentante As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "; Activate SecCentral window " & vbCrLf &
               "if WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "   WinActivate()" & vbCrLf & vbCrLf &
               "; Wait a brief moment for the window to activate" & vbCrLf &
               "Sleep(250)" & vbCrLf & vbCrLf &
               "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "if (windowID) " & vbCrLf &
               "{" & vbCrLf &
               "   WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "   if (WinActive(""ahk_id "" windowID)) " & vbCrLf &
               "   {" & vbCrLf &
               "       Sleep(250)" & vbCrLf &
               "       ; Focus textbox and paste clipboard content" & vbCrLf &
               "       ControlFocus(""ThunderRT6TextBox6"", ""ahk_id "" windowID)" & vbCrLf &
               "       Send(""^v"")" & vbCrLf &
               "       Sleep(250)" & vbCrLf &
               "       Send(""{Enter}"")" & vbCrLf &
               "   }" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "ExitApp"
        End Get
    End Property
    ''' <summary>
    ''' Same upload flow as UploadPdf, with document type "Email". Unlike UploadPdf, it has no early
    ''' exit or message when no SecCentral.exe window exists; it activates whatever WinExist
    ''' returned and continues with the key sequence.
    ''' </summary>
    Public Shared ReadOnly Property CustasUploadPdf As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "#include " & UiaLibName & vbCrLf & vbCrLf &
               "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "WinActivate(windowID)" & vbCrLf & vbCrLf &
               "Send(""^g"")" & vbCrLf &
               "Sleep(1000)" & vbCrLf &
               "ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
               "Sleep(500)" & vbCrLf &
               "Send(""{Enter}"")" & vbCrLf &
               "Sleep(500)" & vbCrLf &
               "Send(""^m"")" & vbCrLf &
               "Sleep(500)" & vbCrLf &
               "WinWait(""Upload"")" & vbCrLf & vbCrLf &
               "FindAndClickValue(targetValue) {" & vbCrLf &
               "    WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
               "    Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
               "    WinActivate(WinTitle)" & vbCrLf &
               "    rootElement := Acc.ElementFromHandle(WinTitle . "" "" . Control)" & vbCrLf &
               "    foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf & vbCrLf &
               "    for each, element in foundElements {" & vbCrLf &
               "        if (element.Role == 29) {" & vbCrLf &
               "            try {" & vbCrLf &
               "                element.DoDefaultAction()" & vbCrLf &
               "                Sleep(200)" & vbCrLf &
               "                location := element.GetLocation()" & vbCrLf &
               "                if (location) {" & vbCrLf &
               "                    x := location.x + (location.w // 2)" & vbCrLf &
               "                    y := location.y + (location.h // 2)" & vbCrLf &
               "                    Click(x, y, 1)" & vbCrLf &
               "                }" & vbCrLf &
               "                return true" & vbCrLf &
               "            } catch as err {" & vbCrLf &
               "                return false" & vbCrLf &
               "            }" & vbCrLf &
               "        }" & vbCrLf &
               "    }" & vbCrLf &
               "    return false" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "FindAndClickValue(A_Clipboard)" & vbCrLf &
               "Sleep(1000)" & vbCrLf & vbCrLf &
               "SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
               SelectTipoDocumento("Email", "") &
               "Sleep(500)" & vbCrLf &
               "SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
               "Sleep(3000)" & vbCrLf &
               "SecCentralEl.ElementFromPath(""c0/"").Click()"
        End Get
    End Property
    ''' <summary>
    ''' Same steps as ScTipoPapel, but it writes the fixed value "Outros" into the combo instead of
    ''' the clipboard, so the result does not depend on what the caller placed there.
    ''' </summary>
    Public Shared ReadOnly Property CustasScTipoPapel As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf &
               "#include " & UiaLibName & vbCrLf & vbCrLf &
               "try {" & vbCrLf &
               "    windowID := WinExist(""Secção Central"")" & vbCrLf &
               "    if !windowID {" & vbCrLf &
               "        MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
               "        ExitApp(1)" & vbCrLf &
               "    }" & vbCrLf &
               "    WinActivate(windowID)" & vbCrLf &
               "    Sleep(200)" & vbCrLf & vbCrLf &
               "    if (!WinActive(""Secção Central"")) {" & vbCrLf &
               "        MsgBox(""Não foi possível ativar a janela Secção Central."")" & vbCrLf &
               "        ExitApp(1)" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    comboHwnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    if (!comboHwnd) {" & vbCrLf &
               "        MsgBox(""Não foi possível encontrar o controle Tipo Papel."")" & vbCrLf &
               "        ExitApp(1)" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    SecCentralEl := UIA.ElementFromHandle(comboHwnd)" & vbCrLf &
               "    SecCentralEl.Value := ""Outros""" & vbCrLf &
               "    Sleep(250)" & vbCrLf &
               "    Send(""{Enter}"")" & vbCrLf &
               "} catch as err {" & vbCrLf &
               "    MsgBox(""Erro ao definir Tipo Papel: "" . err.Message)" & vbCrLf &
               "    ExitApp(1)" & vbCrLf &
               "}"
        End Get
    End Property

    ''' <summary>
    ''' Drives a window whose title contains "Gestão Processual Secretaria" (SetTitleMatchMode 2
    ''' matches substrings). It waits up to 10 s for the window and exits with code 1 if it is
    ''' absent. The clipboard is written straight into ThunderRT6TextBox1 with ControlSetText, Enter
    ''' submits it, and a fixed 5 s pause precedes reading three controls. Those reads pass no
    ''' window, so they use the last found window, which WinExist set. The texts are joined with "|"
    ''' and appended: values "a", "" and "c" give "a||c". A "|" inside a value would shift the
    ''' fields for whoever splits the line.
    ''' </summary>
    Public Shared ReadOnly Property ProcessarLinha As String
        Get
            ' The result path is computed in VB when this getter runs, with backslashes doubled as
            ' in GetAhkTempPath. It points at avulsos\ahk_result.txt beside the assembly, not at
            ' either temp folder, and FileAppend leaves earlier content in place.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf &
               "SetTitleMatchMode 2" & vbCrLf &
               "WinWait (""Gestão Processual Secretaria""), , 10" & vbCrLf &
               "windowID := WinExist(""Gestão Processual Secretaria"")" & vbCrLf &
               "if (!windowID) {" & vbCrLf &
               "    ExitApp(1)" & vbCrLf &
               "}" & vbCrLf &
               "WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "Sleep(250)" & vbCrLf &
               "ControlFocus(""ThunderRT6TextBox1"", ""Gestão Processual Secretaria"")" & vbCrLf &
               "Sleep(250)" & vbCrLf &
               "ControlSetText(A_Clipboard, ""ThunderRT6TextBox1"", ""Gestão Processual Secretaria"")" & vbCrLf &
               "Sleep(250)" & vbCrLf &
               "Send(""{Enter}"")" & vbCrLf &
               "Sleep(5000)" & vbCrLf &
               "value1 := ControlGetText(""AfxOleControl4214"")" & vbCrLf &
               "value2 := ControlGetText(""AfxOleControl4218"")" & vbCrLf &
               "value3 := ControlGetText(""Edit2"")" & vbCrLf &
               "FileAppend(value1 . ""|"" . value2 . ""|"" . value3, """ & Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "avulsos", "ahk_result.txt").Replace("\", "\\") & """)"
        End Get
    End Property

    ''' <summary>
    ''' Finds the window by the partial title "Secção Centra", which SetTitleMatchMode(2) matches
    ''' anywhere in a title. With a non-empty clipboard, it types "#" + clipboard + "#" raw, then
    ''' Enter, then reads TextBox9, TextBox4, the ThunderRT6ComboBox10 text, and the Acc chain
    ''' value. {Raw} keeps characters such as + or ^ from acting as modifiers. Two files are
    ''' appended in the AHK temp folder. For clipboard "X1", X1.txt holds the TextBox9 text, and
    ''' REGX1.txt holds "X1||t9||acc||t4||combo" in that field order. An empty clipboard or an
    ''' inactive window skips all of this and writes nothing.
    ''' </summary>
    Public Shared ReadOnly Property ScCheckPd As String
        Get
            ' #include is a load-time directive, so placing it inside the if block still loads
            ' Acc.ahk for the whole script. Because the clipboard becomes part of two file names,
            ' it must contain only characters valid in a file name.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "SetTitleMatchMode(2)" & vbCrLf &
               "windowID := WinExist(""Secção Centra"")" & vbCrLf &
               "if (!windowID) {" & vbCrLf &
               "    MsgBox(""Could not find the window."")" & vbCrLf &
               "    return" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "WinActivate(""ahk_id "" . windowID)" & vbCrLf &
               "if (WinActive(""ahk_id "" . windowID)) {" & vbCrLf &
               "    if (A_Clipboard != """") {" & vbCrLf &
               "        keyDelay := 0" & vbCrLf & vbCrLf &
               "        barcodeValue := ""{Raw}#"" . A_Clipboard . ""#""" & vbCrLf &
               "        Send barcodeValue" & vbCrLf &
               "        Send ""{Enter}""" & vbCrLf & vbCrLf &
               "        Sleep(100)" & vbCrLf &
               "        ControlFocus(""ThunderRT6TextBox9"", ""ahk_id "" . windowID)" & vbCrLf &
               "        Sleep(100)" & vbCrLf & vbCrLf &
               "        controlText3 := ControlGetText(""ThunderRT6TextBox9"", ""ahk_id "" . windowID)" & vbCrLf &
               "        controlText1 := ControlGetText(""ThunderRT6TextBox4"", ""ahk_id "" . windowID)" & vbCrLf &
               "        controlText4 := ControlGetText(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "        GetTextFromControl(winTitle, accPath) {" & vbCrLf &
               "            oWin := Acc.ElementFromHandle(winTitle)" & vbCrLf &
               "            if (!IsObject(oWin)) {" & vbCrLf &
               "                return" & vbCrLf &
               "            }" & vbCrLf & vbCrLf &
               "            oControl := oWin[4][3][4][2][4][1][4][1][4][1][4]" & vbCrLf &
               "            if (!IsObject(oControl)) {" & vbCrLf &
               "                return" & vbCrLf &
               "            }" & vbCrLf & vbCrLf &
               "            controlText := oControl.Value" & vbCrLf &
               "            return controlText" & vbCrLf &
               "        }" & vbCrLf & vbCrLf &
               "        controlText := GetTextFromControl(""Secção Central"", ""4,3,4,2,4,1,4,1,4,1,4"")" & vbCrLf & vbCrLf &
               "        filePath := """ & GetAhkTempPath() & "\\"" A_Clipboard "".txt""" & vbCrLf &
               "        FileAppend(controlText3, filePath)" & vbCrLf & vbCrLf &
               "        filePath := """ & GetAhkTempPath() & "\\REG"" A_Clipboard "".txt""" & vbCrLf &
               "        FileAppend(A_Clipboard ""||"" controlText3 ""||"" controlText ""||"" controlText1 ""||"" controlText4 , filePath)" & vbCrLf &
         "    }" & vbCrLf &
         "}"
        End Get
    End Property
    ''' <summary>
    ''' Registers a proof document. It chooses "Prova de Depósito-CTT" in ThunderRT6ComboBox10 if
    ''' that control exists, sends Ctrl+G, and after 500 ms checks for a window titled "Origem:". If
    ''' that window is present, it is dismissed with Esc and the script ends, so the upload runs
    ''' only when Ctrl+G opened no such window. Otherwise the script repeats the UploadPdf key
    ''' sequence, selects the file whose Value equals the clipboard plus ".pdf" (clipboard "12345"
    ''' must match "12345.pdf" exactly), picks "Prova de depósito", and performs the two final
    ''' clicks.
    ''' </summary>
    Public Shared ReadOnly Property ScRegistarPd As String
        Get
            ' This copy of FindAndClickValue calls no DoDefaultAction and has no try block. It
            ' clicks the centre of the first Role 29 match with MouseClick, so an error while
            ' locating or clicking is not turned into a false return. This variant also sets
            ' SetTitleMatchMode(2) and waits 200 ms before Ctrl+G.
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "#include " & AccLibName & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf &
               "#include " & UiaLibName & vbCrLf & vbCrLf &
               "SetTitleMatchMode(2)" & vbCrLf &
               "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "WinActivate(windowID)" & vbCrLf &
               "hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "if (hWnd) {" & vbCrLf &
               "    ControlChooseString(""Prova de Depósito-CTT"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "Sleep(200)" & vbCrLf &
               "Send(""^g"")" & vbCrLf &
               "Sleep(500)" & vbCrLf &
               "if (WinExist(""Origem:"")) {" & vbCrLf &
               "    Sleep(200)" & vbCrLf &
               "    Send(""{Esc}"")" & vbCrLf &
               "    ExitApp" & vbCrLf &
               "}" & vbCrLf & vbCrLf &
               "if !WinExist(""Origem:"") {" & vbCrLf &
               "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    WinActivate(windowID)" & vbCrLf &
               "    Sleep(500)" & vbCrLf &
               "    ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
               "    Sleep(500)" & vbCrLf &
               "    Send(""{Enter}"")" & vbCrLf &
               "    Sleep(500)" & vbCrLf &
               "    Send(""^m"")" & vbCrLf &
               "    Sleep(500)" & vbCrLf &
               "    WinWait(""Upload"")" & vbCrLf & vbCrLf &
               "    FindAndClickValue(targetValue) {" & vbCrLf &
               "        WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
               "        Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
               "        WinActivate WinTitle" & vbCrLf &
               "        rootElement := Acc.ElementFromHandle(WinTitle "" "" Control)" & vbCrLf &
               "        foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf &
               "        for each, element in foundElements {" & vbCrLf &
               "            if (element.Role == 29) {" & vbCrLf &
               "                location := element.GetLocation()" & vbCrLf &
               "                x := location.x + (location.w // 2)" & vbCrLf &
               "                y := location.y + (location.h // 2)" & vbCrLf &
               "                MouseClick(""Left"", x, y)" & vbCrLf &
               "                return true" & vbCrLf &
               "            }" & vbCrLf &
               "        }" & vbCrLf &
               "        return false" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    if (FindAndClickValue(A_Clipboard . "".pdf"")) {" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    Sleep(1000)" & vbCrLf &
               "    SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
               SelectTipoDocumento("Prova de depósito", "    ") &
               "    Sleep(500)" & vbCrLf &
               "    SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
               "    Sleep(3000)" & vbCrLf &
               "    SecCentralEl.ElementFromPath(""c0/"").Click()" & vbCrLf &
               "}"
        End Get
    End Property
    ''' <summary>
    ''' Same flow as ScRegistarPd, except the combo choice is "Prova de Recepção", there is no
    ''' SetTitleMatchMode call, and there is no 200 ms pause before Ctrl+G. The document type passed
    ''' to SelectTipoDocumento is "Prova de depósito".
    ''' </summary>
    Public Shared ReadOnly Property ScRegistarPr As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf &
           "#include " & UiaLibName & vbCrLf & vbCrLf &
           "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "WinActivate(windowID)" & vbCrLf &
           "hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "if (hWnd) {" & vbCrLf &
           "    ControlChooseString(""Prova de Recepção"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "Send(""^g"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "if (WinExist(""Origem:"")) {" & vbCrLf &
           "    Sleep(200)" & vbCrLf &
           "    Send(""{Esc}"")" & vbCrLf &
           "    ExitApp" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "if !WinExist(""Origem:"") {" & vbCrLf &
           "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "    WinActivate(windowID)" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""{Enter}"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""^m"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    WinWait(""Upload"")" & vbCrLf & vbCrLf &
           "    FindAndClickValue(targetValue) {" & vbCrLf &
           "        WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
           "        Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
           "        WinActivate WinTitle" & vbCrLf &
           "        rootElement := Acc.ElementFromHandle(WinTitle "" "" Control)" & vbCrLf &
           "        foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf &
           "        for each, element in foundElements {" & vbCrLf &
           "            if (element.Role == 29) {" & vbCrLf &
           "                location := element.GetLocation()" & vbCrLf &
           "                x := location.x + (location.w // 2)" & vbCrLf &
           "                y := location.y + (location.h // 2)" & vbCrLf &
           "                MouseClick(""Left"", x, y)" & vbCrLf &
           "                return true" & vbCrLf &
           "            }" & vbCrLf &
           "        }" & vbCrLf &
           "        return false" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    if (FindAndClickValue(A_Clipboard . "".pdf"")) {" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    Sleep(1000)" & vbCrLf &
           "    SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
           SelectTipoDocumento("Prova de depósito", "    ") &
           "    Sleep(500)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
           "    Sleep(3000)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""c0/"").Click()" & vbCrLf &
           "}"
        End Get
    End Property

    ''' <summary>
    ''' Combo choice "Aviso de Recepção"; otherwise the same sequence as ScRegistarPr, including the
    ''' "Prova de depósito" document type.
    ''' </summary>
    Public Shared ReadOnly Property ScRegistarAr As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf &
           "#include " & UiaLibName & vbCrLf & vbCrLf &
           "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "WinActivate(windowID)" & vbCrLf &
           "hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "if (hWnd) {" & vbCrLf &
           "    ControlChooseString(""Aviso de Recepção"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "Send(""^g"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "if (WinExist(""Origem:"")) {" & vbCrLf &
           "    Sleep(200)" & vbCrLf &
           "    Send(""{Esc}"")" & vbCrLf &
           "    ExitApp" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "if !WinExist(""Origem:"") {" & vbCrLf &
           "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "    WinActivate(windowID)" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""{Enter}"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""^m"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    WinWait(""Upload"")" & vbCrLf & vbCrLf &
           "    FindAndClickValue(targetValue) {" & vbCrLf &
           "        WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
           "        Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
           "        WinActivate WinTitle" & vbCrLf &
           "        rootElement := Acc.ElementFromHandle(WinTitle "" "" Control)" & vbCrLf &
           "        foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf &
           "        for each, element in foundElements {" & vbCrLf &
           "            if (element.Role == 29) {" & vbCrLf &
           "                location := element.GetLocation()" & vbCrLf &
           "                x := location.x + (location.w // 2)" & vbCrLf &
           "                y := location.y + (location.h // 2)" & vbCrLf &
           "                MouseClick(""Left"", x, y)" & vbCrLf &
           "                return true" & vbCrLf &
           "            }" & vbCrLf &
           "        }" & vbCrLf &
           "        return false" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    if (FindAndClickValue(A_Clipboard . "".pdf"")) {" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    Sleep(1000)" & vbCrLf &
           "    SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
           SelectTipoDocumento("Prova de depósito", "    ") &
           "    Sleep(500)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
           "    Sleep(3000)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""c0/"").Click()" & vbCrLf &
           "}"
        End Get
    End Property

    ''' <summary>
    ''' The generated text is identical, character for character, to ScRegistarAr's, so either
    ''' property produces the same run.
    ''' </summary>
    Public Shared ReadOnly Property ScRegistarAv As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
           "#SingleInstance Force" & vbCrLf &
           "#NoTrayIcon" & vbCrLf &
           "#include " & AccLibName & vbCrLf &
           "OnError((exception, mode) => -1)" & vbCrLf &
           "#include " & UiaLibName & vbCrLf & vbCrLf &
           "windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "WinActivate(windowID)" & vbCrLf &
           "hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "if (hWnd) {" & vbCrLf &
           "    ControlChooseString(""Aviso de Recepção"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "Send(""^g"")" & vbCrLf &
           "Sleep(500)" & vbCrLf &
           "if (WinExist(""Origem:"")) {" & vbCrLf &
           "    Sleep(200)" & vbCrLf &
           "    Send(""{Esc}"")" & vbCrLf &
           "    ExitApp" & vbCrLf &
           "}" & vbCrLf & vbCrLf &
           "if !WinExist(""Origem:"") {" & vbCrLf &
           "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
           "    WinActivate(windowID)" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    ControlFocus(""ThunderRT6TextBox9"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""{Enter}"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    Send(""^m"")" & vbCrLf &
           "    Sleep(500)" & vbCrLf &
           "    WinWait(""Upload"")" & vbCrLf & vbCrLf &
           "    FindAndClickValue(targetValue) {" & vbCrLf &
           "        WinTitle := ""ahk_exe SecCentral.exe""" & vbCrLf &
           "        Control := ""ahk_child WindowsForms10.Window.8.app.0.3553390_*_ad127""" & vbCrLf &
           "        WinActivate WinTitle" & vbCrLf &
           "        rootElement := Acc.ElementFromHandle(WinTitle "" "" Control)" & vbCrLf &
           "        foundElements := rootElement.FindElements({Value: targetValue}, ""Descendants"")" & vbCrLf &
           "        for each, element in foundElements {" & vbCrLf &
           "            if (element.Role == 29) {" & vbCrLf &
           "                location := element.GetLocation()" & vbCrLf &
           "                x := location.x + (location.w // 2)" & vbCrLf &
           "                y := location.y + (location.h // 2)" & vbCrLf &
           "                MouseClick(""Left"", x, y)" & vbCrLf &
           "                return true" & vbCrLf &
           "            }" & vbCrLf &
           "        }" & vbCrLf &
           "        return false" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    if (FindAndClickValue(A_Clipboard . "".pdf"")) {" & vbCrLf &
           "    }" & vbCrLf & vbCrLf &
           "    Sleep(1000)" & vbCrLf &
           "    SecCentralEl := UIA.ElementFromHandle(""ahk_exe SecCentral.exe"")" & vbCrLf &
           SelectTipoDocumento("Prova de depósito", "    ") &
           "    Sleep(500)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""Y/Y0"").Click()" & vbCrLf &
           "    Sleep(3000)" & vbCrLf &
           "    SecCentralEl.ElementFromPath(""c0/"").Click()" & vbCrLf &
           "}"
        End Get
    End Property

    ''' <summary>
    ''' Pushes the clipboard into the NUIPC field. It activates the first window whose title
    ''' contains "Secção", presses F12, writes the clipboard into ThunderRT6TextBox4 with
    ''' ControlSetText (a direct write, not a paste), focuses the box, and presses Enter. Whether or
    ''' not that part ran, the script then sets ThunderRT6ComboBox10 on the SecCentral.exe window to
    ''' "E-Mail - Recibos" and presses Enter. The empty catch swallows every error, so failures show
    ''' up only as the message boxes in the branches.
    ''' </summary>
    Public Shared ReadOnly Property ScSyncNuipc As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "try {" & vbCrLf &
               "    windowID := WinExist(""Secção"")" & vbCrLf &
               "    if (windowID) {" & vbCrLf &
               "        WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "        if (WinActive(""ahk_id "" windowID)) {" & vbCrLf &
               "            Sleep(200)" & vbCrLf &
               "            Send(""{F12}"")" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlSetText(A_Clipboard, ""ThunderRT6TextBox4"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlFocus(""ThunderRT6TextBox4"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(250)" & vbCrLf &
               "            Send(""{Enter}"")" & vbCrLf &
               "        } else {" & vbCrLf &
               "            MsgBox(""Maximize a janela do modulo da Secção Central e repita a sincronização"")" & vbCrLf &
               "        }" & vbCrLf &
               "    } else {" & vbCrLf &
               "        MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    WinActivate(windowID)" & vbCrLf &
               "    hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "    if (hWnd) {" & vbCrLf &
               "        ControlChooseString(""E-Mail - Recibos"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "        Sleep(250)" & vbCrLf &
               "        Send(""{Enter}"")" & vbCrLf &
               "    }" & vbCrLf &
               "}" & vbCrLf &
               "catch {" & vbCrLf &
               "}"
        End Get
    End Property

    ''' <summary>
    ''' Same as ScSyncNuipc, except F4 is pressed instead of F12 before the field is written.
    ''' </summary>
    Public Shared ReadOnly Property ScSyncNuipcF4 As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "try {" & vbCrLf &
               "    windowID := WinExist(""Secção"")" & vbCrLf &
               "    if (windowID) {" & vbCrLf &
               "        WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "        if (WinActive(""ahk_id "" windowID)) {" & vbCrLf &
               "            Sleep(200)" & vbCrLf &
               "            Send(""{F4}"")" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlSetText(A_Clipboard, ""ThunderRT6TextBox4"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlFocus(""ThunderRT6TextBox4"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(250)" & vbCrLf &
               "            Send(""{Enter}"")" & vbCrLf &
               "        } else {" & vbCrLf &
               "            MsgBox(""Maximize a janela do modulo da Secção Central e repita a sincronização"")" & vbCrLf &
               "        }" & vbCrLf &
               "    } else {" & vbCrLf &
               "        MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    WinActivate(windowID)" & vbCrLf &
               "    hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "    if (hWnd) {" & vbCrLf &
               "        ControlChooseString(""E-Mail - Recibos"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "        Sleep(250)" & vbCrLf &
               "        Send(""{Enter}"")" & vbCrLf &
               "    }" & vbCrLf &
               "}" & vbCrLf &
               "catch {" & vbCrLf &
               "}"
        End Get
    End Property

    ''' <summary>
    ''' Same as ScSyncNuipc, except the clipboard goes into ThunderRT6TextBox7 instead of
    ''' ThunderRT6TextBox4.
    ''' </summary>
    Public Shared ReadOnly Property ScSyncReferencia As String
        Get
            Return "#Requires AutoHotkey v2.0" & vbCrLf &
               "#SingleInstance Force" & vbCrLf &
               "#NoTrayIcon" & vbCrLf &
               "OnError((exception, mode) => -1)" & vbCrLf & vbCrLf &
               "try {" & vbCrLf &
               "    windowID := WinExist(""Secção"")" & vbCrLf &
               "    if (windowID) {" & vbCrLf &
               "        WinActivate(""ahk_id "" windowID)" & vbCrLf &
               "        if (WinActive(""ahk_id "" windowID)) {" & vbCrLf &
               "            Sleep(200)" & vbCrLf &
               "            Send(""{F12}"")" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlSetText(A_Clipboard, ""ThunderRT6TextBox7"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(300)" & vbCrLf &
               "            ControlFocus(""ThunderRT6TextBox7"", ""ahk_id "" windowID)" & vbCrLf &
               "            Sleep(250)" & vbCrLf &
               "            Send(""{Enter}"")" & vbCrLf &
               "        } else {" & vbCrLf &
               "            MsgBox(""Maximize a janela do modulo da Secção Central e repita a sincronização"")" & vbCrLf &
               "        }" & vbCrLf &
               "    } else {" & vbCrLf &
               "        MsgBox(""Por favor abra o Modulo da Secção Central."")" & vbCrLf &
               "    }" & vbCrLf & vbCrLf &
               "    windowID := WinExist(""ahk_exe SecCentral.exe"")" & vbCrLf &
               "    WinActivate(windowID)" & vbCrLf &
               "    hWnd := ControlGetHwnd(""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "    if (hWnd) {" & vbCrLf &
               "        ControlChooseString(""E-Mail - Recibos"", ""ThunderRT6ComboBox10"", ""ahk_id "" . windowID)" & vbCrLf &
               "        Sleep(250)" & vbCrLf &
               "        Send(""{Enter}"")" & vbCrLf &
               "    }" & vbCrLf &
               "}" & vbCrLf &
               "catch {" & vbCrLf &
               "}"
        End Get
    End Property

    ''' <summary>
    ''' Prepares the run environment. Failure is reported by logging and returning False, not by
    ''' throwing. The order matters: folders first; then the three required files must exist under
    ''' ResourcesPath, where a missing one raises FileNotFoundException, caught below; then both
    ''' libraries are copied into TempPath with overwrite, so a changed library replaces an older
    ''' copy. ExecuteScriptAsync calls this at the start of every run, which also restores TempPath
    ''' after Cleanup.
    ''' </summary>
    Public Shared Function Initialize() As Boolean
        Try
            ' This only creates the directory. If it had been missing, the file check below still
            ' fails and Initialize returns False.
            If Not Directory.Exists(ResourcesPath) Then
                Directory.CreateDirectory(ResourcesPath)
            End If

            If Not Directory.Exists(TempPath) Then
                Directory.CreateDirectory(TempPath)
            End If

            ' The loop stops at the first missing file, so only that file's full path appears in
            ' the logged message.
            For Each requiredFile As String In {Path.Combine(ResourcesPath, AhkExeName), Path.Combine(ResourcesPath, AccLibName), Path.Combine(ResourcesPath, UiaLibName)}
                If Not File.Exists(requiredFile) Then
                    Throw New FileNotFoundException($"Required file not found: {requiredFile}")
                End If
            Next

            ' The scripts' bare #include lines find these copies because the script file and the
            ' working directory are both TempPath. The originals in ResourcesPath are never
            ' included directly.
            File.Copy(Path.Combine(ResourcesPath, AccLibName), Path.Combine(TempPath, AccLibName), True)
            File.Copy(Path.Combine(ResourcesPath, UiaLibName), Path.Combine(TempPath, UiaLibName), True)

            Return True

        Catch ex As Exception
            LogError($"Initialization failed: {ex.Message}")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Check meant for display. It returns String.Empty when all files are present and a message
    ''' otherwise. Unlike Initialize, it creates nothing, lists every missing file by bare name
    ''' instead of stopping at the first, and returns exceptions as text. With only UIA.ahk absent,
    ''' the result is the "Missing required files in" line ending in a colon, then a newline, then
    ''' "UIA.ahk".
    ''' </summary>
    Public Shared Function VerifyRequiredFiles() As String
        Try
            If Not Directory.Exists(ResourcesPath) Then
                Return $"Resources directory not found at: {ResourcesPath}"
            End If

            Dim missingFiles As New List(Of String)
            For Each requiredFile As String In {AhkExeName, AccLibName, UiaLibName}
                If Not File.Exists(Path.Combine(ResourcesPath, requiredFile)) Then
                    missingFiles.Add(requiredFile)
                End If
            Next

            If missingFiles.Count > 0 Then
                Return $"Missing required files in {ResourcesPath}:{Environment.NewLine}" &
                       String.Join(Environment.NewLine, missingFiles)
            End If

            ' An empty string is the success signal, so callers test for emptiness rather than for
            ' Nothing.
            Return String.Empty

        Catch ex As Exception
            Return $"Error verifying files: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' Blocking wrapper with a fixed 5000 ms timeout; the calling thread waits for the AutoHotkey
    ''' process. Task.Wait wraps failures in AggregateException, so a TimeoutException arrives only
    ''' as the inner exception. ExecuteScriptAsync has already logged the failure; it is logged
    ''' again here with the wrapper's message and then rethrown.
    ''' </summary>
    Public Shared Sub ExecuteScript(scriptContent As String)
        Try
            ExecuteScriptAsync(scriptContent, 5000).Wait()
        Catch ex As Exception
            LogError($"Failed to execute script synchronously: {ex.Message}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes TempPath recursively, removing leftover .ahk files and both library copies. Errors,
    ''' such as a file still held by a running script, are logged and swallowed so shutdown
    ''' continues.
    ''' </summary>
    Public Shared Sub Cleanup()
        Try
            If Directory.Exists(TempPath) Then
                Directory.Delete(TempPath, True)
            End If
        Catch ex As Exception
            LogError($"Failed to cleanup: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub LogError(message As String)
        ' Every message gets the "AhkScripts: " prefix so entries can be attributed to this class;
        ' the second argument is passed as Nothing.
        AppLogger.Error($"AhkScripts: {message}", Nothing)
    End Sub

    ''' <summary>
    ''' Runs one script and completes when AutoHotkey exits, or throws on timeout. A False from
    ''' Initialize becomes an exception. The script is written to a GUID-named .ahk file so runs
    ''' never share a file name, the interpreter starts without a window, and the file is deleted
    ''' after the wait. The exit code is not read, so a script that ends with ExitApp(1) after
    ''' showing a message still counts as success here. Every exception is logged and rethrown
    ''' unchanged.
    ''' </summary>
    Public Shared Async Function ExecuteScriptAsync(scriptContent As String, Optional timeoutMs As Integer = 5000) As Task
        Try
            If Not Initialize() Then
                Throw New Exception("Failed to initialize AHK environment")
            End If

            Dim tempScriptPath As String = Path.Combine(TempPath, $"{Guid.NewGuid()}.ahk")
            ' The scripts contain non-ASCII text such as "Secção Central", which is stored as
            ' UTF-8. Encoding.UTF8 also writes a byte-order mark at the start of the file.
            File.WriteAllText(tempScriptPath, scriptContent, Encoding.UTF8)

            ' UseShellExecute must be False for CreateNoWindow to take effect. The script path is
            ' quoted so a temp folder with spaces stays one argument, and WorkingDirectory is
            ' TempPath so relative names resolve to the library copies.
            Dim processInfo As New ProcessStartInfo() With {
                .FileName = AhkExePath,
                .Arguments = $"""{tempScriptPath}""",
                .UseShellExecute = False,
                .CreateNoWindow = True,
                .WorkingDirectory = TempPath
            }

            ' Disposing the Process object releases its handle but does not stop a running
            ' process, which is why the timeout path below kills it explicitly.
            Using process = Diagnostics.Process.Start(processInfo)
                Using cts As New CancellationTokenSource(timeoutMs)
                    Try
                        ' The timeout comes from WaitForExit(timeoutMs) returning False inside the
                        ' task, which throws OperationCanceledException. The token from cts only
                        ' stops the task from starting if it is already cancelled. With the
                        ' default 5000, a script still running after 5 s is killed and a
                        ' TimeoutException reading "Script execution timed out after 5000ms" is
                        ' thrown.
                        Await Task.Run(Function()
                                           If Not process.WaitForExit(timeoutMs) Then Throw New OperationCanceledException()
                                           Return True
                                       End Function, cts.Token)
                    Catch ex As OperationCanceledException
                        ' If the process exits between the failed wait and this check, the
                        ' cancellation is swallowed and the run is treated as finished.
                        If Not process.HasExited Then
                            process.Kill()
                            Throw New TimeoutException($"Script execution timed out after {timeoutMs}ms")
                        End If
                    End Try
                End Using
            End Using

            ' Reached only when the wait completes without an exception. After a timeout or any
            ' earlier error, the .ahk file stays in TempPath until Cleanup deletes the folder.
            If File.Exists(tempScriptPath) Then
                File.Delete(tempScriptPath)
            End If

        Catch ex As Exception
            LogError($"Failed to execute script: {ex.Message}")
            ' Rethrowing with a bare Throw keeps the original stack trace for the caller after
            ' logging.
            Throw
        End Try
    End Function
End Class
