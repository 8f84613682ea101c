''' <summary>
''' Startup routine that sizes the two shared data arrays to indices 0–20, clears the issue, save
''' and analysis flags, records the program version and points the data folder at the Data subfolder
''' of the application directory.
''' </summary>
Public Module modMAIN

    Public Sub Main()
        On Error Resume Next

        ReDim Europsfdata(20)
        ReDim ConcreteData(20)

        ' Str puts a leading space before non-negative numbers, so a file version 3.2 gives " 3.
        ' 2".
        Ver = Str(FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) & "." & Str(FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart)
        IssueDate = "NOT ISSUED"
        DataSaveD = False
        AnFlag = False
        InFlag = False

        Dim cw_key As Single = 0.0F
        Dim wprf_key As Single = 0.0F
        Dim wbushing_key As Single = 0.0F

        MyAppPath = My.Application.Info.DirectoryPath
        envfile = MyAppPath & "\Data\"
        iStarting = True
        nDiv = nPoints - 1
        curProject.version = curVersion

        Exit Sub
Err_Handler:
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub: Main Module: Main.vb"
        Reset()
    End Sub
End Module
