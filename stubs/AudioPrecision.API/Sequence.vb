' Stand-in for the instrument's control software: not the maker's library.
' A project file is plain text, one "Key value" a line ("#" starts a comment):
'   Path (signal path name)[; unchecked]
'   Measurement (name); (lower limit) (upper limit); (one reading per channel)[; unchecked]
' Each Measurement belongs to the Path above it. A reading that is not a number (such as
' "nolock") stands for no signal lock: it fails both limit checks and makes the results HasErrors.
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

Public Class Sequence
    Inherits List(Of ISignalPath)
    Public ReadOnly Property Report As New SequenceReport(Me)
    Friend ReadOnly ProjectName As String = ""
    ''' <summary>The measurements that the last Run ran, and whether the report was on then.</summary>
    Friend ReadOnly LastRun As New List(Of ISequenceMeasurement)
    Friend LastRunReported As Boolean

    Friend Sub New()
    End Sub

    Friend Sub New(fileName As String)
        ProjectName = Path.GetFileName(fileName)
        For Each entry In StandInFile.Read(fileName)
            Dim fields = entry(1).Split(";"c)
            Select Case entry(0)
                Case "Path" : Add(New ISignalPath(fields))
                Case "Measurement" : Me(Count - 1).Add(New ISequenceMeasurement(fields))
            End Select
        Next
    End Sub

    Public Overloads ReadOnly Property Item(name As String) As ISignalPath
        Get
            Return Find(Function(signalPath) signalPath.Name = name)
        End Get
    End Property

    ''' <summary>Runs every checked measurement of every checked signal path.</summary>
    Public Sub Run()
        LastRun.Clear()
        LastRunReported = Report.Checked
        For Each signalPath In Me
            If signalPath.Checked Then
                For Each measurement In signalPath
                    If measurement.Checked Then
                        measurement.Run()
                        LastRun.Add(measurement)
                    End If
                Next
            End If
        Next
    End Sub

    Public ReadOnly Property Passed As Boolean
        Get
            Return LastRun.TrueForAll(Function(measurement) measurement.SequenceResults.TrueForAll(Function(result) result.Passed))
        End Get
    End Property
End Class

Public Class ISignalPath
    Inherits List(Of ISequenceMeasurement)
    Public ReadOnly Property Name As String
    Public Property Checked As Boolean

    Friend Sub New(fields As String())
        Name = fields(0).Trim()
        Checked = Not (fields.Length > 1 AndAlso fields(1).Trim() = "unchecked")
    End Sub

    Public Overloads ReadOnly Property Item(name As String) As ISequenceMeasurement
        Get
            Return Find(Function(measurement) measurement.Name = name)
        End Get
    End Property
End Class

Public Class ISequenceMeasurement
    Public ReadOnly Property Name As String
    Public Property Checked As Boolean
    ''' <summary>Empty until the measurement runs.</summary>
    Public ReadOnly Property SequenceResults As New SequenceResults
    Private ReadOnly Limits As String()
    Private ReadOnly Readings As String()

    Friend Sub New(fields As String())
        Name = fields(0).Trim()
        Limits = fields(1).Trim().Split(" "c)
        Readings = fields(2).Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Checked = Not (fields.Length > 3 AndAlso fields(3).Trim() = "unchecked")
    End Sub

    Public Sub Run()
        SequenceResults.Clear()
        SequenceResults.Add(New ISequenceResult(Array.ConvertAll(Readings, AddressOf ToNumber), ToNumber(Limits(0)), ToNumber(Limits(1))))
    End Sub

    ''' <summary>A text that is not a number gives NaN, which fails every comparison.</summary>
    Private Shared Function ToNumber(text As String) As Double
        Dim value As Double
        If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then Return value
        Return Double.NaN
    End Function
End Class

Public Class SequenceResults
    Inherits List(Of ISequenceResult)

    Public ReadOnly Property HasErrors As Boolean
        Get
            Return Exists(Function(result) Array.Exists(result.Values, AddressOf Double.IsNaN))
        End Get
    End Property
End Class

Public Class ISequenceResult
    Friend ReadOnly Values As Double()
    Private ReadOnly LowerLimit As Double
    Private ReadOnly UpperLimit As Double

    Friend Sub New(values As Double(), lowerLimit As Double, upperLimit As Double)
        Me.Values = values
        Me.LowerLimit = lowerLimit
        Me.UpperLimit = upperLimit
    End Sub

    Public ReadOnly Property ChannelCount As Integer
        Get
            Return Values.Length
        End Get
    End Property

    Public Function PassedLowerLimitCheckOnChannel(channel As Integer) As Boolean
        Return Values(channel) >= LowerLimit
    End Function

    Public Function PassedUpperLimitCheckOnChannel(channel As Integer) As Boolean
        Return Values(channel) <= UpperLimit
    End Function

    Friend Function PassedOnChannel(channel As Integer) As Boolean
        Return PassedLowerLimitCheckOnChannel(channel) AndAlso PassedUpperLimitCheckOnChannel(channel)
    End Function

    Friend Function Passed() As Boolean
        Return Enumerable.Range(0, ChannelCount).All(AddressOf PassedOnChannel)
    End Function
End Class

Public Class SequenceReport
    Private ReadOnly Owner As Sequence
    Public Property Checked As Boolean

    Friend Sub New(owner As Sequence)
        Me.Owner = owner
    End Sub

    ''' <summary>
    ''' Writes a one-page PDF naming the project and, for each measurement that the last Run ran
    ''' with the report on, whether each channel passed. Throws when the file cannot be written.
    ''' </summary>
    Public Sub ExportPdf(fileName As String)
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        Dim page = builder.AddPage(PageSize.A4)
        Dim top As Double = 800
        page.AddText("Project: " & Owner.ProjectName, 14, New PdfPoint(50, top), font)
        For Each signalPath In Owner
            For Each measurement In signalPath
                If Owner.LastRunReported AndAlso Owner.LastRun.Contains(measurement) Then
                    For Each result In measurement.SequenceResults
                        Dim channels = Enumerable.Range(0, result.ChannelCount).Select(Function(channel) String.Format("Ch{0} {1}", channel + 1, If(result.PassedOnChannel(channel), "Passed", "Failed")))
                        top -= 20
                        page.AddText(signalPath.Name & ": " & measurement.Name & ": " & String.Join(", ", channels), 10, New PdfPoint(50, top), font)
                    Next
                End If
            Next
        Next
        File.WriteAllBytes(fileName, builder.Build())
    End Sub
End Class
