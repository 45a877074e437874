Imports System.IO 'Needed for the StreamReader, StreamWriter
Imports System.Text
Imports System.Math


Friend Module Main

    Dim version As String = "17023"
    ''' <summary>
    ''' This is read when the module is first used, so it records the start time in the current
    ''' culture's format.
    ''' </summary>
    Dim currdate As String = Now.ToString

    ''' <summary>
    ''' The whole log is built in memory and only reaches disk at the final write. A failure before
    ''' that point leaves no log file.
    ''' </summary>
    Dim sboutlog As New StringBuilder()

    Dim FlagInh As Boolean
    Dim FlagSoil As Boolean
    Dim FlagDermal As Boolean
    Dim FlagMMother As Boolean
    Dim FlagWater As Boolean
    Dim FlagFish As Boolean
    Dim FlagCrop As Boolean
    Dim FlagBeef As Boolean
    Dim FlagDairy As Boolean
    Dim FlagPig As Boolean
    Dim FlagChicken As Boolean
    Dim FlagEgg As Boolean
    Dim FlagFAH3rdTrito16 As Boolean
    Dim FlagFAH16to70 As Boolean
    Dim FlagHWaterHotClimate As Boolean
    Dim FlagTier2 As Boolean

    Dim RecType As String
    Dim ExposureD As String
    Dim Scenario As String
    Dim DBRType1 As String
    Dim CalcMethod As String
    Dim IntakePercentile As String
    Dim WorkerNote As String
    Dim Activity8Hr As String
    Dim DermalClimate As String
    Dim HHomegrownCrop As String
    Dim HAnimalBD As String
    Dim HAnimalPCE As String

    Dim WorkerEF As Single 'Formerly WEF
    Dim GLCAdjFactor As Single 'formerly AdjFactor 
    Dim Deposition As Single
    Dim SoilMixingRate As Single 'formerly SoilMixRate
    Dim HWaterSA As Single 'Formerly WSA1
    Dim HWaterVolume As Single 'Formallly WVolumeD 
    Dim HWaterVolYear As Single 'Formerly WVolumeY  
    Dim HWaterFraction As Single  'Formerly WaterFrac 
    Dim FWaterSA As Single 'Formerly WSA2 
    Dim FWaterVolume As Single 'Formerly WaterVolumeF 
    Dim FWaterVolYear As Single 'Formerly WaterVolumeYF 
    Dim FWaterFraction As Single  'Formerly WaterFracF 
    Dim HLeafy As Single 'Formerly HLy 
    Dim HExposed As Single 'Formerly HEx 
    Dim HProtected As Single 'Formerly HPr 
    Dim HRoot As Single  'Formerly HRt 
    Dim HBeef As Single 'Formerly HfBeef 
    Dim HPork As Single 'Formerly HfPork 
    Dim HPoultry As Single  'Formery HfPoultry 
    Dim HEggs As Single 'Fromerly HfEggs 
    Dim HDairy As Single 'Formerly HfDairy 
    Dim BDWaterSA As Single 'Formerly BWSA1 
    Dim BDWaterVolume As Single 'Formerly BWVolumeD 
    Dim BDWaterVolYear As Single 'Formerly BWVolumeSY 
    Dim BWaterFraction As Single 'Formerly BWaterFrac 
    Dim DWaterFraction As Single 'Formerly DWaterFrac 
    Dim BGrazingFraction As Single  'formerly BGrazeFrac 
    Dim DGrazingFraction As Single 'Formerly DGrazeFrac 
    Dim PCWaterSA As Single 'Formerly PCWSA1 
    Dim PCWaterVolume As Single 'Formerly PCWVolumeD 
    Dim PCWaterVolYear As Single 'Formerly PCWVolumeSY 
    Dim PWaterFraction As Single 'Formerly PWaterFrac 
    Dim CWaterFraction As Single 'Formerly CWaterFrac 
    Dim EWaterFraction As Single 'Formerly EWaterFrac 

    Dim PFGround As Single 'Formerly PFSoil 
    Dim PFOnsiteFeed As Single 'Formerly PFOnFeed 
    Dim PFLeafy As Single 'Formerly PFLy 
    Dim PFExposed As Single 'Formerly PFEx 
    Dim PFProtected As Single 'Formery PFPr 
    Dim PFRoot As Single 'Formerly PFRt 
    Dim CFGround As Single 'Formerly CFSoil 
    Dim CFOnsiteFeed As Single 'Formerly CFOnFeed 
    Dim CFLeafy As Single 'Formerly CFLy 
    Dim CFExposed As Single 'Formerly CFEx 
    Dim CFProtected As Single 'Formerly CFPr 
    Dim CFRoot As Single 'Formerly CFRt 
    Dim EFGround As Single 'Formerly EFSoil 
    Dim EFOnsiteFeed As Single  'Formerly EFOnFeed 
    Dim EFLeafy As Single  'Formerly EFLy 
    Dim EFExposed As Single  'Formerly EFEx 
    Dim EFProtected As Single  'Formerly EFPr 
    Dim EFRoot As Single  'Formerly EFRt 

    Dim GLCList As String  'List of the name of the GLCs 
    Dim PollutantList As String  'List of pollutants to process
    Dim PathwayRec As String  'List of pathways
    Dim OutputPath As String 'Path for output files
    Dim Title As String 'Title of run from the command line, also used for output file name
    Dim Err1 As Boolean = False 'Flag for when a file error has been found
    Dim AMode As Boolean
    Dim rectArrayPol(,) As String
    Dim rectArrayPathway(,) As String
    Dim rectArrayGLCs(,) As String
    Dim outlog As String
    Dim POSTFILE8 As Boolean = False
    Dim POSTFILECAN As Boolean = False
    Dim UDDB As Boolean = False
    Dim FileInputName As String = ""
    Dim totalrec As Long
    Dim ScenarioInfo As String
    Dim ScenarioFAH As String
    Dim ScenarioUD As String

    <STAThread()> _
    Sub Main()

        GetCommandLineParam()

    End Sub

    Public Sub GetCommandLineParam()
        Dim InputFile As String
        Dim ArgCount As Integer
        Dim CommandArgs() As String

        ' The header goes in before the arguments are checked, so every log file begins with the
        ' version and start time.
        outlog = "HARP2 - HRACalc (dated " & version & ") " & currdate & " - Output Log"
        sboutlog.AppendLine(outlog)
        sboutlog.AppendLine("")

        CommandArgs = Environment.GetCommandLineArgs()

        Try
            ' GetCommandLineArgs puts the program path at index 0, so the upper bound is 1 only
            ' when exactly one argument follows. For example, "HRACalc run.txt" gives two elements
            ' and an upper bound of 1.
            ArgCount = UBound(CommandArgs, 1)
            If ArgCount = 1 Then
                InputFile = CommandArgs(1)
                FileInputName = " Input File: " & InputFile
                Console.WriteLine("READING INPUT FILE")
                LoadInputFile(InputFile)
            Else
                Console.WriteLine("No file found")
                Err1 = True
            End If

            ' The success line depends only on Err1, and an error ends the process with exit
            ' code 1.
            If Not Err1 Then
                outlog = "HRA ran successfully"
                sboutlog.AppendLine(outlog)
            Else
                Environment.ExitCode = 1
            End If

            ' With no input file there is no output folder, and so no log.
            If OutputPath <> "" Then
                Using sw As New StreamWriter(OutputPath & "\" & Title & "Output.txt")
                    sw.Write(sboutlog.ToString())
                End Using
            End If
        Catch ex As Exception
            ' Any exception raised while loading or during the first write ends up here and gets
            ' the same message, followed by the exception's own. Lines already logged are kept
            ' ahead of it.
            Console.WriteLine("Error Reading Input File")
            Console.WriteLine(ex.Message)
            outlog = "Error Reading Input File"
            sboutlog.AppendLine(outlog)
            sboutlog.AppendLine(ex.Message)
            Environment.ExitCode = 1
            ' Before the output folder is read, or when it cannot be written, the console message
            ' is the only report.
            Try
                If OutputPath <> "" Then
                    Using sw As New StreamWriter(OutputPath & "\" & Title & "Output.txt")
                        sw.Write(sboutlog.ToString())
                    End Using
                End If
            Catch
            End Try
        End Try
    End Sub
End Module
