' Stand-in for the instrument and its control software: not the maker's library.
' Only what the self-test program calls is here.

''' <summary>
''' The instrument. New reads it from instrument.txt beside the program, one "Key value" a line
''' ("#" starts a comment):
'''   SoftwareVersion 6.1.3.217
'''   HwModel (model name)
'''   InstrumentID (serial number)
'''   Module (board name) (major software revision)   - one line a board
'''   Option (APxOption name)                         - one line an option present
'''   APx1701 Online                                  - an APx1701 is online; else it is not
''' When the file cannot be read, New throws, as when the software cannot start.
''' </summary>
Public Class APx500
    Public Property Visible As Boolean
    Public ReadOnly Property Version As New InstrumentVersion
    Public ReadOnly Property APx1701 As New APx1701Unit
    ''' <summary>The open project's sequence: empty until OpenProject.</summary>
    Public ReadOnly Property Sequence As New Sequence

    Public Sub New(visible As Boolean)
        Me.Visible = visible
        For Each entry In StandInFile.Read(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "instrument.txt"))
            Select Case entry(0)
                Case "SoftwareVersion" : Version.SoftwareVersion = entry(1)
                Case "HwModel" : Version.HwModel = entry(1)
                Case "InstrumentID" : Version.InstrumentID = entry(1)
                Case "Module"
                    Dim board = entry(1).Split(" "c)
                    Version.Modules.Add(New IInstrumentModule With {.BoardName = board(0), .SwVersionMajorRevision = Integer.Parse(board(1))})
                Case "Option" : Version.Options.Add([Enum].Parse(GetType(APxOption), entry(1)))
                Case "APx1701" : APx1701.Online = (entry(1) = "Online")
            End Select
        Next
    End Sub

    ''' <summary>Reads a project file (format in Sequence.vb); throws when it is missing.</summary>
    Public Sub OpenProject(fileName As String)
        _Sequence = New Sequence(fileName)
    End Sub
End Class

Public Class InstrumentVersion
    Public Property SoftwareVersion As String
    Public Property HwModel As String
    Public Property InstrumentID As String
    Public ReadOnly Property Modules As New List(Of IInstrumentModule)
    Friend ReadOnly Options As New List(Of APxOption)

    Public Function IsOptionPresent(requested As APxOption) As Boolean
        Return Options.Contains(requested)
    End Function
End Class

Public Class IInstrumentModule
    Public Property BoardName As String
    Public Property SwVersionMajorRevision As Integer
End Class

Public Class APx1701Unit
    Public Property Online As Boolean
End Class

Public Enum APxOption
    SW_BLUETOOTH_FREQ_CURVES
    SW_BLUETOOTH_FILTERS
    SW_BLUETOOTH_SEQUENCE
End Enum

Friend Module StandInFile
    ''' <summary>The lines of a stand-in file as {key, value}: "#" starts a comment, blank lines are skipped.</summary>
    Function Read(fileName As String) As IEnumerable(Of String())
        Return From line In File.ReadAllLines(fileName)
               Let text = line.Split("#"c)(0).Trim()
               Where text <> ""
               Select text.Split(New Char() {" "c}, 2)
    End Function
End Module
