''' <summary>
''' Converts a colon-keyed SDF text export into an XML document rooted at RAS2GIS, reading the input
''' once from top to bottom. The caller sets SetSDF and SetXML, then calls ConvertSDF2XML. That
''' method opens both files into the shared fileRead and fileWrite fields, watches for BEGIN markers
''' and hands each section to a Process routine, which pulls its own lines through ReadNextLine up
''' to the section's END marker. The header routine fills the class-level profile count, names, IDs
''' and aliases that the cross-section, bounds and storage-area writers index, so the header must
''' precede those sections.
''' </summary>
Public Class clsSDF2XML
    ''' <summary>
    ''' The one input cursor shared by every Process routine and by ReadNextLine; it is opened and
    ''' closed only in ConvertSDF2XML, so a routine returns with the reader left just past the last
    ''' line it consumed.
    ''' </summary>
    Private fileRead As IO.StreamReader
    ''' <summary>
    ''' Every routine appends to this one writer in call order, so element nesting in the output
    ''' follows the order in which sections appear in the input.
    ''' </summary>
    Private fileWrite As IO.StreamWriter
    ''' <summary>
    ''' Counts ReadNextLine calls since the conversion began. It is reset to zero in ConvertSDF2XML
    ''' and shown in each parsing error message. Lines read directly with fileRead.ReadLine do not
    ''' advance it.
    ''' </summary>
    Private LineNumber As Long
    'File Names
    Private _SDF As String
    ''' <summary>
    ''' Path of the input file. ConvertSDF2XML checks that it exists and opens it, so it must be set
    ''' before that call.
    ''' </summary>
    Public Property SetSDF() As String
        Get
            Return _SDF
        End Get
        Set(ByVal value As String)
            _SDF = value
        End Set
    End Property

    Private _XML As String
    ''' <summary>
    ''' Path of the output file. IO.File.CreateText creates it, or empties an existing file once the
    ''' replace prompt is accepted or skipped.
    ''' </summary>
    Public Property SetXML() As String
        Get
            Return _XML
        End Get
        Set(ByVal value As String)
            _XML = value
        End Set
    End Property
    'Profiles
    Private _nProfiles As Integer
    ''' <summary>
    ''' _ProfileIDs, _ProfileNames and _ProfileAlias are parallel arrays filled together by the
    ''' header's PROFILENAMES case, with index n holding profile n + 1. Every later writer loops
    ''' from 0 to _nProfiles - 1 over them, so per-profile values elsewhere in the file line up with
    ''' profiles either by position or by matching _ProfileNames text. They live on the instance and
    ''' persist between conversions until a new header resizes them.
    ''' </summary>
    Private _ProfileIDs() As String
    Private _ProfileNames() As String
    Private _ProfileAlias() As String

    ''' <summary>
    ''' Indentation unit; each written element is prefixed with one copy per nesting level.
    ''' </summary>
    Private s2 As String
    Public Sub New()
        s2 = "  "
    End Sub
    ''' <summary>
    ''' Silent chooses which message boxes this routine shows. 0 shows all of them. 1 shows only the
    ''' missing-input notice and the replace prompt. Any other value shows none here. Message boxes
    ''' raised inside the Process routines are shown without looking at Silent.
    ''' </summary>
    Public Sub ConvertSDF2XML(Optional ByVal Silent As Integer = 0)

        Dim ans As MsgBoxResult
        'Read the SDF file.
        If Not IO.File.Exists(_SDF) Then
            If (Silent = 0) Or (Silent = 1) Then
                MsgBox("The SDF file doesn't exist!")
            End If
            ' Returns before either file is touched, so no empty output is created for a missing
            ' input.
            Exit Sub
        End If
        'Verify output file
        If IO.File.Exists(_XML) Then
            ans = MsgBoxResult.Ok
            If (Silent = 0) Or (Silent = 1) Then
                ans = MsgBox("The file " + _XML + " exists!" + vbCrLf + "It is going to be replaced!", MsgBoxStyle.OkCancel)
            End If
            ' With no prompt ans stays Ok and the file is replaced.
            If ans = MsgBoxResult.Cancel Then Exit Sub
        End If
        'Open the SDF for reading.
        Try
            ' The reader is opened before the writer, so a failure to create the output leaves
            ' only the reader to close.
            fileRead = New IO.StreamReader(_SDF)
        Catch fileEr As Exception
            If Silent = 0 Then
                MsgBox("Failed to access input file! " + _SDF + vbCrLf + fileEr.Message, MsgBoxStyle.Critical)
            End If
            Exit Sub
        End Try
        'Open the XML for writting.
        Try
            ' CreateText makes a new file or truncates an existing one, so from here on the old
            ' content of the output path is gone.
            fileWrite = IO.File.CreateText(_XML)
        Catch fileEr As Exception
            If Silent = 0 Then
                MsgBox("Failed to create output file! " + _XML + vbCrLf + fileEr.Message, MsgBoxStyle.Critical)
            End If
            ' The reader is already open at this point and must be released, because the
            ' conversion stops here.
            fileRead.Close()
            Exit Sub
        End Try
        'Write the top
        fileWrite.WriteLine("<?xml version=" + Chr(34) + "1.0" + Chr(34) + "?>" + vbCrLf + "<RAS2GIS>")
        'First version of the XML is just an replacement of the original file format.

        'for each tag
        Dim LnIn, LnOut As String

        ' A single Try covers the whole scan. This Catch receives exceptions rethrown by a writer
        ' section, and any exception from a section's reading loop that has no Try of its own,
        ' such as the EndOfStreamException ReadNextLine raises when input ends before an END
        ' marker. It closes both files and leaves the output as written so far, without the
        ' closing RAS2GIS tag.
        Try
            ' Resets the line counter so that error messages count from the start of this file,
            ' even when the instance is reused.
            LineNumber = 0
            ' After each Process routine returns, its END line has been consumed, so this loop
            ' resumes on the first line after the section.
            While fileRead.EndOfStream = False
                LnIn = ReadNextLine()
                ' ReadNextLine returns an empty string only when nothing but blank lines remained,
                ' so that last read is skipped here.
                If Len(LnIn) > 0 Then
                    ' Markers are compared after LineStripAll and UCase, so 'Begin Header:' and
                    ' 'BEGIN-HEADER:' both become BEGINHEADER:. A line that matches no marker,
                    ' including any line outside a section, is passed over without output.
                    LnOut = UCase(LineStripAll(LnIn))
                    If LnOut = "BEGINHEADER:" Then
                        ' The header sets _nProfiles and the profile arrays. The cross-section,
                        ' bounds and storage-area writers read these arrays by profile index.
                        ProcessHeader()
                    ElseIf LnOut = "BEGINSTREAMNETWORK:" Then
                        ProcessStreamNetwork()
                    ElseIf LnOut = "BEGINCROSSSECTIONS:" Then
                        ProcessXSs()
                    ElseIf LnOut = "BEGINBOUNDS:" Then
                        ProcessBounds()
                    ElseIf LnOut = "BEGINBRIDGES:" Then
                    ElseIf LnOut = "BEGINLEVEES:" Then
                    ElseIf LnOut = "BEGININEFFECTIVEAREAS:" Then
                    ElseIf LnOut = "BEGINBLOCKEDOBSTRUCTIONS:" Then
                    ElseIf LnOut = "BEGINSTORAGEAREAS:" Then
                        ProcessStorageAreas()
                    End If
                End If
            End While

            ' The closing root tag is written only on this success path. The writer is closed
            ' first so the output is flushed before the reader goes.
            fileWrite.WriteLine("</RAS2GIS>")
            fileWrite.Close()
            fileRead.Close()
            If Silent = 0 Then
                MsgBox("HEC-RAS Export File converted from SDF to XML format.")
            End If
        Catch convEx As Exception
            If Silent = 0 Then
                ' The message shows only the exception text. A failure inside a section has
                ' usually been reported already by that section's own message box.
                MsgBox("Error during file conversion." + vbCrLf + convEx.Message, MsgBoxStyle.Exclamation)
            End If
            fileWrite.Close()
            fileRead.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Reads key: value lines up to ENDHEADER: and keeps each recognised value in a local variable.
    ''' Only after the loop does it write the Header element, so the output order is fixed here and
    ''' not by the order of keys in the file. Values under keys not listed below are dropped.
    ''' </summary>
    Private Sub ProcessHeader()
        'Inside Header
        Dim gRAS_DTM_Type As String = ""
        Dim gDWork As String = ""
        Dim gDName As String = ""
        Dim gSWork As String = ""
        Dim gSNet As String = ""
        Dim gXWork As String = ""
        Dim gXName As String = ""
        Dim gRAS_MAPPROJ As String = ""
        Dim gRAS_ZONE As String = ""
        Dim gRAS_DATUM As String = ""
        Dim gRAS_VERTDATUM As String = ""
        Dim gRAS_UNITS As String = ""
        ' Both counts stay 0 when the file lacks these keys. A non-numeric value makes CLng throw
        ' into the parsing Catch.
        Dim gRAS_NumReaches, gRAS_NumXSs As Long
        ' Stays empty when the header has no spatial extent block, and the SpatialExtent element
        ' below is then left out.
        Dim ExtentStr As String = ""

        Dim nPos As Integer
        Dim sLine, Ln1, Ln2 As String
        Dim n As Integer
        Dim nL As Integer
        Dim ARRY() As String

        fileWrite.WriteLine(s2 + "<Header>")
        ' This is the first line after BEGINHEADER:. Each pass ends by reading the next line, so
        ' the END test sees every line.
        sLine = ReadNextLine()
        Try
            Do While UCase(LineStripAll(sLine)) <> "ENDHEADER:"
                If InStr(sLine, ":") > 0 Then
                    ' Only the first colon splits the line, so a value that holds a drive path
                    ' keeps its own colon. 'DTM: C:\gis\terrain' gives key 'DTM' and value
                    ' 'C:\gis\terrain'.
                    nPos = InStr(sLine, ":")
                    Ln1 = Trim(Left(sLine, nPos - 1))
                    Ln2 = Trim(Right(sLine, Len(sLine) - nPos))
                Else
                    ' A line without a colon clears both parts, so no case below matches and the
                    ' line is ignored.
                    Ln1 = ""
                    Ln2 = ""
                End If
                ' Keys are matched after LineStripAll and UCase, so 'DTM Type' and 'DTM-TYPE' both
                ' hit DTMTYPE.
                Select Case UCase(LineStripAll(Ln1))
                    Case "DTMTYPE"
                        gRAS_DTM_Type = Ln2
                    Case "DTM"
                        ' The path is split at its last backslash, or at its last forward slash
                        ' when it has no backslash. In 'C:\gis\terrain' (14 characters) the last
                        ' backslash is at 7, so the workspace is Left(6) = 'C:\gis' and the layer
                        ' is the last 14 - 7 = 7 characters, 'terrain'. Ampersands are removed
                        ' from the workspace only. With no separator, both parts stay empty.
                        nL = InStrRev(Ln2, "\")
                        If nL = 0 Then nL = InStrRev(Ln2, "/")
                        If nL >= 1 Then
                            gDWork = Replace(Left(Ln2, nL - 1), "&", "")
                            gDName = Right(Ln2, Len(Ln2) - nL)
                        Else
                            gDWork = ""
                            gDName = ""
                        End If
                    Case "STREAMLAYER"
                        ' Same last-separator split as the DTM case, giving the stream layer's
                        ' workspace and layer name.
                        nL = InStrRev(Ln2, "\")
                        If nL = 0 Then nL = InStrRev(Ln2, "/")
                        If nL >= 1 Then
                            gSWork = Replace(Left(Ln2, nL - 1), "&", "")
                            gSNet = Right(Ln2, Len(Ln2) - nL)
                        Else
                            gSWork = ""
                            gSNet = ""
                        End If
                    Case "CROSSSECTIONLAYER"
                        ' Same last-separator split as the DTM case, giving the cross-section
                        ' layer's workspace and layer name.
                        nL = InStrRev(Ln2, "\")
                        If nL = 0 Then nL = InStrRev(Ln2, "/")
                        If nL >= 1 Then
                            gXWork = Replace(Left(Ln2, nL - 1), "&", "")
                            gXName = Right(Ln2, Len(Ln2) - nL)
                        Else
                            gXWork = ""
                            gXName = ""
                        End If
                    Case "MAPPROJECTION"
                        gRAS_MAPPROJ = Ln2
                    Case "PROJECTIONZONE"
                        gRAS_ZONE = Ln2
                    Case "DATUM"
                        gRAS_DATUM = Ln2
                    Case "UNITS"
                        gRAS_UNITS = Ln2
                    Case "VERTICALDATUM"
                        gRAS_VERTDATUM = Ln2
                    Case "BEGINSPATIALEXTENT"
                        'BEGINSPATIALEXTENT:
                        '    XMIN:	181767.9688
                        '    XMAX:	201906.7813
                        '    YMIN:	135959.7344
                        '    YMAX:	151997.4688
                        'ENDSPATIALEXTENT:
                        ExtentStr = s2 + "<SpatialExtent"
                        ' This inner loop starts on the BEGINSPATIALEXTENT: line itself, whose key
                        ' matches none of the four cases, and reads on until ENDSPATIALEXTENT:.
                        ' The outer read after the Select then moves past that END line. 'XMIN:
                        ' 181767.9688' appends XMin="181767.9688". A bound missing from the block
                        ' is simply left out of the element.
                        Do While UCase(LineStripAll(sLine)) <> "ENDSPATIALEXTENT:"
                            If InStr(sLine, ":") > 0 Then
                                ' The split is at every colon, and only the text between the first
                                ' and second colon is used as the value.
                                ARRY = Split(sLine, ":")
                                Select Case UCase(Trim(ARRY(0)))
                                    Case "XMIN"
                                        ExtentStr = ExtentStr + " XMin=" + Chr(34) + Trim(ARRY(1)) + Chr(34)
                                    Case "XMAX"
                                        ExtentStr = ExtentStr + " XMax=" + Chr(34) + Trim(ARRY(1)) + Chr(34)
                                    Case "YMIN"
                                        ExtentStr = ExtentStr + " YMin=" + Chr(34) + Trim(ARRY(1)) + Chr(34)
                                    Case "YMAX"
                                        ExtentStr = ExtentStr + " YMax=" + Chr(34) + Trim(ARRY(1)) + Chr(34)
                                End Select
                            End If
                            sLine = ReadNextLine()
                        Loop
                        ExtentStr = ExtentStr + "/>"
                    Case "NUMBEROFPROFILES"
                        ' This count must appear before PROFILENAMES, because that case reads
                        ' exactly this many lines. CInt throws on a non-numeric value.
                        _nProfiles = CInt(Ln2)
                    Case "PROFILENAMES"
                        ' Reads the next _nProfiles raw lines straight from fileRead, bypassing
                        ' ReadNextLine, so blank lines become names and LineNumber does not
                        ' advance. Each pass grows the three arrays by one slot. Profile n + 1
                        ' gets the padded ID from GenerateRASProfileNameID and an alias from
                        ' GenerateRASProfileAlias. With _nProfiles at 0 nothing is read.
                        For n = 0 To _nProfiles - 1
                            sLine = Trim(fileRead.ReadLine())
                            ReDim Preserve _ProfileNames(n)
                            _ProfileNames(n) = sLine
                            ReDim Preserve _ProfileIDs(n)
                            _ProfileIDs(n) = GenerateRASProfileNameID(n + 1)
                            ReDim Preserve _ProfileAlias(n)
                            _ProfileAlias(n) = GenerateRASProfileAlias(sLine)
                        Next
                    Case "NUMBEROFREACHES"
                        gRAS_NumReaches = CLng(Ln2)
                    Case "NUMBEROFCROSSSECTIONS"
                        gRAS_NumXSs = CLng(Ln2)

                End Select
                ' Advances past the line just handled, including the END line of a spatial extent
                ' block.
                sLine = ReadNextLine()
            Loop
        Catch hdrExcp As Exception
            ' A read or conversion failure is reported and swallowed. The values gathered so far
            ' are still written below, and ConvertSDF2XML resumes from wherever the reader
            ' stopped.
            MsgBox("Error processing HEADER information." + vbCrLf + "Last line read, Line: " + LineNumber.ToString + vbCrLf + hdrExcp.Message, MsgBoxStyle.Exclamation)
        End Try

        Try
            ' The three layer elements are always written, with empty attributes when their keys
            ' were absent.
            fileWrite.WriteLine(s2 + s2 + "<DTM Type= " + Chr(34) + gRAS_DTM_Type + Chr(34) + " Layer=" + Chr(34) + gDName + Chr(34) + " Workspace=" + Chr(34) + gDWork + Chr(34) + "/>")
            fileWrite.WriteLine(s2 + s2 + "<StreamLayer Layer=" + Chr(34) + gSNet + Chr(34) + " Workspace=" + Chr(34) + gSWork + Chr(34) + "/>")
            fileWrite.WriteLine(s2 + s2 + "<CrossSectionLayer Layer=" + Chr(34) + gXName + Chr(34) + " Workspace=" + Chr(34) + gXWork + Chr(34) + "/>")
            If ExtentStr <> "" Then fileWrite.WriteLine(ExtentStr)

            ' One Profile element per header profile. Alias and description pass through
            ' SecurityElement.Escape, which turns &, <, >, " and ' into XML entities so that names
            ' cannot break the attribute quoting.
            fileWrite.WriteLine(s2 + s2 + "<Profiles NumberOf=" + Chr(34) + CStr(_nProfiles) + Chr(34) + ">")
            For n = 0 To _nProfiles - 1
                fileWrite.WriteLine(s2 + s2 + s2 + "<Profile ID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + " Alias=" + Chr(34) + Security.SecurityElement.Escape(_ProfileAlias(n)) + Chr(34) + " Description=" + Chr(34) + Security.SecurityElement.Escape(_ProfileNames(n)) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + "</Profiles>")

            fileWrite.WriteLine(s2 + s2 + "<NumberOfReaches>" + gRAS_NumReaches.ToString + "</NumberOfReaches>")
            fileWrite.WriteLine(s2 + s2 + "<NumberOfCrossSections>" + gRAS_NumXSs.ToString + "</NumberOfCrossSections>")

            fileWrite.WriteLine(s2 + s2 + "<MapProjection>" + gRAS_MAPPROJ + "</MapProjection>")
            fileWrite.WriteLine(s2 + s2 + "<ProjectionZone>" + gRAS_ZONE + "</ProjectionZone>")
            fileWrite.WriteLine(s2 + s2 + "<Datum>" + gRAS_DATUM + "</Datum>")
            fileWrite.WriteLine(s2 + s2 + "<MapUnits>" + gRAS_UNITS + "</MapUnits>")
            fileWrite.WriteLine(s2 + s2 + "<VerticalDatum>" + gRAS_VERTDATUM + "</VerticalDatum>")
            fileWrite.WriteLine(s2 + "</Header>")
        Catch EX As Exception
            MsgBox("Error writing HEADER information." + vbCrLf + EX.Message, MsgBoxStyle.Exclamation)
            ' Unlike parsing errors, write errors are rethrown, so ConvertSDF2XML's Catch closes
            ' both files and the conversion stops.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Wraps the network in a StreamNetwork element. Each ENDPOINT line is written at once as an
    ''' EndPoint element, and each REACH: line is handed to ProcessReach, which consumes that reach
    ''' through its END: line. Other lines up to ENDSTREAMNETWORK: are skipped. There is no Try
    ''' here, so an exception from ReadNextLine goes straight to ConvertSDF2XML.
    ''' </summary>
    Private Sub ProcessStreamNetwork()
        Dim ARRY(3) As String
        fileWrite.WriteLine(s2 + "<StreamNetwork>")
        Dim sLine As String
        sLine = ReadNextLine()
        'If we are reading we may get the endpoint, reach ID points or reaches.
        Do While UCase(LineStripAll(sLine)) <> "ENDSTREAMNETWORK:"
            ' Matched as a substring of the upper-cased line, so indentation or a tab before the
            ' key does not matter.
            If InStr(UCase(sLine), "ENDPOINT:") > 0 Then
                'End point information is used to connect Streams
                '    ENDPOINT:	3470044.8005979196, 696965.7898924269, 1548.009949517059, 319
                Dim Ln2 As String
                ' The text after the first colon is split on commas into X, Y, Z and ID.
                ' '3470044.80, 696965.78, 1548.00, 319' gives four pieces, each trimmed when
                ' written. A line with fewer than four pieces throws out of this routine.
                Ln2 = Trim(Split(sLine, ":")(1))
                ARRY = Split(Ln2, ",")
                '<EndPoint X="" Y="" Z="" ID=""/>
                fileWrite.WriteLine(s2 + s2 + "<EndPoint X=" + Chr(34) + Trim(ARRY(0)) + Chr(34) + _
                                                      " Y=" + Chr(34) + Trim(ARRY(1)) + Chr(34) + _
                                                      " Z=" + Chr(34) + Trim(ARRY(2)) + Chr(34) + _
                                                      " ID=" + Chr(34) + Trim(ARRY(3)) + Chr(34) + "/>")
            ElseIf UCase(LineStripAll(sLine)) = "REACH:" Then
                'Start reading the reach
                ProcessReach()
            End If
            ' Advances to the line after the one just handled. For a reach, that is the line after
            ' ProcessReach's END: line.
            sLine = ReadNextLine()
        Loop
        fileWrite.WriteLine(s2 + "</StreamNetwork>")
    End Sub
    ''' <summary>
    ''' Collects one reach's IDs, end points and centerline points, then writes them as a Reach
    ''' element. The reach ends at an END: line, not at EndReach:. The EndReach: line just becomes a
    ''' key that matches no case.
    ''' </summary>
    Private Sub ProcessReach()
        '    BeginStreamNetwork:
        'Reach:
        '  STREAMID:	Genegantslet
        '  REACHID:	Genegantslet-Sheep
        '  FROMPOINT:	3552424.7714772131, 691549.79318612816, 19.11022291571647, 6
        '  TOPOINT:	3552424.7714772131, 691549.79318612816, 19.11022291571647, 13
        '  CENTERLINEPATTERN:	1 1 1 1 1 1 1
        '  CENTERLINE:
        '      3552424.7714772131, 691549.79318612816, 19.11022291571647,	1004408.7919829734
        'EndReach:
        '  END:

        Dim CLx(), CLy(), CLz(), SL() As String
        Dim nCL As Integer
        'Declare generic variables
        Dim nPos As Integer = 0
        Dim ln1 As String = ""
        Dim sline As String
        Dim n As Integer
        Dim sStreamID, sReachID, sFromPoint, sToPoint As String
        Dim ln2 As String = ""
        sStreamID = ""
        sReachID = ""
        sFromPoint = ""
        sToPoint = ""
        Dim ARRY(3) As String
        ' Each array starts with one slot. nCL, not the array length, counts stored points, so a
        ' reach with no centerline writes an empty Part.
        ReDim CLx(0)
        ReDim CLy(0)
        ReDim CLz(0)
        ReDim SL(0)
        nCL = 0
        fileWrite.WriteLine(s2 + s2 + "<Reach>")

        sline = ReadNextLine()
        Try
            Do While UCase(LineStripAll(sline)) <> "END:"
                ' Unlike the header, a line without a colon keeps the key of the last keyed line.
                ' That carry-over is how the coordinate lines after 'CENTERLINE:' reach the
                ' CENTERLINE case below.
                If InStr(sline, ":") > 0 Then
                    nPos = InStr(sline, ":")
                    ln1 = Trim(Left(sline, nPos - 1))
                    ln2 = Trim(Right(sline, Len(sline) - nPos))
                End If

                Select Case UCase(LineStripAll(ln1))
                    Case "STREAMID"
                        sStreamID = ln2
                    Case "REACHID"
                        sReachID = ln2
                    Case "FROMPOINT"
                        sFromPoint = ln2
                    Case "TOPOINT"
                        sToPoint = ln2
                    Case "CENTERLINE"
                        ' The keyed 'CENTERLINE:' line itself has a colon and stores nothing. Only
                        ' the point lines after it are kept.
                        If InStr(sline, ":") <= 0 Then
                            ' Tabs and spaces are removed before the comma split, so '3552424.77,
                            ' 691549.79, 19.11,<tab>1004408.79' yields X, Y, Z and station without
                            ' padding. Each point grows all four parallel arrays by one. A line
                            ' with fewer than four values throws into the parsing Catch.
                            ARRY = Split(LineStripSpace(sline), ",")
                            nCL = nCL + 1
                            ReDim Preserve CLx(nCL - 1)
                            ReDim Preserve CLy(nCL - 1)
                            ReDim Preserve CLz(nCL - 1)
                            ReDim Preserve SL(nCL - 1)
                            CLx(nCL - 1) = ARRY(0)
                            CLy(nCL - 1) = ARRY(1)
                            CLz(nCL - 1) = ARRY(2)
                            SL(nCL - 1) = ARRY(3)
                        End If

                End Select
                sline = ReadNextLine()
            Loop
        Catch ReachException As Exception
            ' The reach collected so far is still written below. The reader stays wherever the
            ' failure happened, and the network loop goes on from there.
            MsgBox("Error processing REACH information." + vbCrLf + "Last line read, Line: " + LineNumber.ToString + vbCrLf + ReachException.Message, MsgBoxStyle.Exclamation)
        End Try

        Try
            ' IDs are escaped because they are free text. Point strings and coordinates are
            ' written exactly as read.
            fileWrite.WriteLine(s2 + s2 + s2 + "<StreamID>" + Security.SecurityElement.Escape(sStreamID) + "</StreamID>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<ReachID>" + Security.SecurityElement.Escape(sReachID) + "</ReachID>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<FromPoint>" + sFromPoint + "</FromPoint>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<ToPoint>" + sToPoint + "</ToPoint>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<CenterLine>")
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Part>")
            For n = 0 To nCL - 1
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + CLx(n) + Chr(34) + " Y=" + Chr(34) + CLy(n) + Chr(34) + " Z=" + Chr(34) + CLz(n) + Chr(34) + " Station=" + Chr(34) + SL(n) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</Part>")
            fileWrite.WriteLine(s2 + s2 + s2 + "</CenterLine>")
            fileWrite.WriteLine(s2 + s2 + "</Reach>")
        Catch EX As Exception
            MsgBox("Error writing REACH information." + vbCrLf + EX.Message, MsgBoxStyle.Exclamation)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Emits the CrossSections wrapper and passes each CROSSSECTION: line to ProcessAXS, which
    ''' reads through its END: line. Other lines up to ENDCROSSSECTIONS: are skipped. There is no
    ''' Try here, so read errors at this level go to ConvertSDF2XML.
    ''' </summary>
    Private Sub ProcessXSs()
        '    BeginCrossSections:

        'CrossSection:
        '    STREAMID:	Genegantslet
        '    REACHID:	Genegantslet-Sheep
        '    STATION:	33994.9 *
        '    NODENAME:Michigan_Avenue_Bridge_XS
        '    Type:CUTLINE
        '          3472839.9999999963          724254.99999999744
        'EndCrossSection:
        ' EndCrossSections:
        fileWrite.WriteLine(s2 + "<CrossSections>")
        Dim sLine As String
        sLine = ReadNextLine()
        Do While UCase(LineStripAll(sLine)) <> "ENDCROSSSECTIONS:"
            If UCase(LineStripAll(sLine)) = "CROSSSECTION:" Then
                ProcessAXS()
            End If
            sLine = ReadNextLine()
        Loop
        fileWrite.WriteLine(s2 + "</CrossSections>")
    End Sub
    ''' <summary>
    ''' Gathers one cross section into local parallel arrays with a counter for each, then writes a
    ''' CrossSection element in a fixed order. Per-profile data is tied to the header's profiles in
    ''' two ways. WATERELEVATION and the extent lists are matched by position. Velocity, ice, shear
    ''' and power entries are matched by comparing their stored profile ID text with _ProfileNames.
    ''' </summary>
    Private Sub ProcessAXS()
        'Declare generic variables
        Dim sLine As String
        Dim ln1 As String = ""
        Dim ln2 As String = ""
        Dim nPos, n, ic As Integer
        Dim sPF As String
        Dim Done As Boolean
        Dim ARRY(), ARRYZ(), aWS(), LArr() As String
        'Variables for each XS Attributes
        Dim sStream, sReach, sInterp, sStation, sNodeName As String
        'Number of points for each XS element
        Dim nLL, nTopo, nNV, nLv, nIA, nWS, nAW, nVel, nIce, nSh, nSP As Integer
        'Storage variables for XS elements
        Dim CLxU(), CLyU() As String 'Cut line
        Dim CLxTopo(), CLyTopo(), CLzTopo() As String 'Topography
        Dim SLlen() As String 'Reach lengths (Left, Center, Right)
        Dim SLpr() As String 'Bank positions (Left, Right)
        Dim NV1(), NV2() As String 'NVALUES
        Dim nRf(), nPr(), nElev() As String 'Levee
        Dim nIA1(), nIA2() As String 'Ineffective Areas
        Dim WPr(0) As String 'Water elevation
        Dim WS2(0) As String 'Water Surface extents
        Dim aRV2() As String 'Active flow extents
        Dim VelPF(), VelAlongF(), VelValue() As String 'Velocities
        Dim IcePF(), IceAlongF(), IceValue() As String 'Ice Thickness
        Dim ShearPF(), ShearAlongF(), ShearValue() As String 'Shear Stress
        Dim PowerPF(), PowerAlongF(), PowerValue() As String 'Stream Power

        nPos = 0
        sStream = ""
        sReach = ""
        sStation = ""
        ' Not interpolated until a STATION value carrying an asterisk says otherwise.
        sInterp = "N"
        sNodeName = ""
        ReDim SLlen(2)
        ReDim SLpr(1)
        ' An empty first reach length means REACHLENGTHS never appeared, and the ReachLengths
        ' element is then left out. Bank positions default to 0 and are always written.
        SLlen(0) = ""
        SLpr(0) = "0"
        SLpr(1) = "0"
        ReDim CLxU(0)
        ReDim CLyU(0)
        nLL = 0

        ReDim CLxTopo(0)
        ReDim CLyTopo(0)
        ReDim CLzTopo(0)
        nTopo = 0

        ReDim NV1(0)
        ReDim NV2(0)
        nNV = 0

        ReDim nRf(0)
        ReDim nPr(0)
        ReDim nElev(0)
        nLv = 0

        ReDim nIA1(0)
        ReDim nIA2(0)
        nIA = 0

        nWS = 0

        ReDim aRV2(0)
        nAW = 0

        ReDim VelPF(0)
        ReDim VelAlongF(0)
        ReDim VelValue(0)
        nVel = 0

        ReDim IcePF(0)
        ReDim IceAlongF(0)
        ReDim IceValue(0)
        nIce = 0

        ReDim ShearPF(0)
        ReDim ShearAlongF(0)
        ReDim ShearValue(0)
        nSh = 0

        ReDim PowerPF(0)
        ReDim PowerAlongF(0)
        ReDim PowerValue(0)
        nSP = 0

        ReDim ARRY(1)
        ReDim ARRYZ(2)
        ReDim aWS(3)
        sPF = ""
        ' Done is set by the PROFILEID loop once it has already read the line the outer loop must
        ' examine next.
        Done = False

        fileWrite.WriteLine(s2 + s2 + "<CrossSection>")

        sLine = ReadNextLine()
        Try
            Do While UCase(LineStripAll(sLine)) <> "END:"

                ' As in ProcessReach, a line without a colon keeps the previous key. This routes
                ' each point line to the list case opened by the keyed line above it.
                If InStr(sLine, ":") > 0 Then
                    nPos = InStr(sLine, ":")
                    ln1 = Trim(Left(sLine, nPos - 1))
                    ln2 = Trim(Right(sLine, Len(sLine) - nPos))
                End If

                Select Case UCase(LineStripAll(ln1))
                    Case "STREAMID"
                        sStream = ln2
                    Case "REACHID"
                        sReach = ln2
                    Case "STATION"
                        sStation = ln2
                        ' 'STATION: 33994.9 *' sets Interp to Y and removes the asterisk. A
                        ' station without one gets N.
                        If InStr(sStation, "*") > 0 Then
                            sInterp = "Y"
                            sStation = Replace(sStation, "*", "")
                        Else
                            sInterp = "N"
                        End If
                    Case "NODENAME"
                        ' LineStripWild turns the listed punctuation into underscores, so the name
                        ' keeps its length and word breaks.
                        sNodeName = LineStripWild(ln2)
                    Case "CUTLINE"
                        ' Points under the cut line key are X,Y pairs, stored in file order as the
                        ' cut line's vertices.
                        If InStr(sLine, ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLine), ",")
                            nLL = nLL + 1
                            ReDim Preserve CLxU(nLL - 1)
                            ReDim Preserve CLyU(nLL - 1)
                            CLxU(nLL - 1) = ARRY(0)
                            CLyU(nLL - 1) = ARRY(1)
                        End If
                    Case "SURFACELINE"
                        If InStr(sLine, ":") <= 0 Then
                            ' Surface points are X,Y,Z triples. Their keyed line is the
                            ' SURFACELINE: line on which the PROFILEID loop stopped.
                            ARRYZ = Split(LineStripSpace(sLine), ",")
                            nTopo = nTopo + 1
                            ReDim Preserve CLxTopo(nTopo - 1)
                            ReDim Preserve CLyTopo(nTopo - 1)
                            ReDim Preserve CLzTopo(nTopo - 1)
                            CLxTopo(nTopo - 1) = ARRYZ(0)
                            CLyTopo(nTopo - 1) = ARRYZ(1)
                            CLzTopo(nTopo - 1) = ARRYZ(2)
                        End If
                    Case "REACHLENGTHS"
                        'SLlen: array for section lengths
                        '        LEFT     	RIGHT
                        'LL	= 	SLlen(0)	
                        'CH	= 	SLlen(1)	
                        'RL	= 		SLlen(2)
                        ARRYZ = Split(LineStripSpace(ln2), ",")
                        ' 'REACHLENGTHS: 100, 120, 110' fills left, center and right in that
                        ' order. Fewer than three values make the index throw into the parsing
                        ' Catch.
                        For n = 0 To 2
                            SLlen(n) = ARRYZ(n)
                        Next
                    Case "BANKPOSITIONS"
                        'SLpr: array for bank stations
                        ARRY = Split(LineStripSpace(ln2), ",")
                        ' Bank positions come as a left,right pair on the keyed line itself.
                        For n = 0 To 1
                            SLpr(n) = ARRY(n)
                        Next

                    Case "NVALUES"
                        ' Each point line is a pair: a fraction along the section and a roughness
                        ' value, written later as Fraction and NValue.
                        If InStr(sLine, ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLine), ",")
                            nNV = nNV + 1
                            ReDim Preserve NV1(nNV - 1)
                            NV1(nNV - 1) = ARRY(0)
                            ReDim Preserve NV2(nNV - 1)
                            NV2(nNV - 1) = ARRY(1)
                        End If
                    Case "LEVEEPOSITIONS"
                        ' Each point line is a triple, stored as levee ID, position along the
                        ' section and elevation.
                        If InStr(sLine, ":") <= 0 Then
                            ARRYZ = Split(LineStripSpace(sLine), ",")
                            nLv = nLv + 1
                            ReDim Preserve nRf(nLv - 1)
                            ReDim Preserve nPr(nLv - 1)
                            ReDim Preserve nElev(nLv - 1)
                            nRf(nLv - 1) = ARRYZ(0)
                            nPr(nLv - 1) = ARRYZ(1)
                            nElev(nLv - 1) = ARRYZ(2)

                        End If
                    Case "INEFFECTIVEPOSITIONS"
                        ' Each point line is a pair of begin and end fractions for one ineffective
                        ' area.
                        If InStr(sLine, ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLine), ",")
                            nIA = nIA + 1
                            ReDim Preserve nIA1(nIA - 1)
                            ReDim Preserve nIA2(nIA - 1)
                            nIA1(nIA - 1) = ARRY(0)
                            nIA2(nIA - 1) = ARRY(1)
                        End If
                    Case "WATERELEVATION"
                        'WPr: Water surface for each profile 
                        LArr = Split(LineStripSpace(ln2), ",")
                        ' WPr gets one slot per profile and is filled in profile order. With three
                        ' profiles, 'WATERELEVATION: 101.2, 102.5, 103.9' gives 101.2 to P001 and
                        ' 103.9 to P003. A shorter list throws into the parsing Catch.
                        ReDim Preserve WPr(_nProfiles - 1)
                        For n = 0 To _nProfiles - 1
                            WPr(n) = LArr(n)
                        Next
                    Case "WATERSURFACEEXTENTS"
                        'Water surface extent array XMin, XMax, YMin, YMax
                        If InStr(sLine, ":") <= 0 Then
                            ' Every point line appends its four values to WS2. The writer treats
                            ' line k as profile k and reads indices 4k to 4k+3, so these lines
                            ' must follow the header's profile order.
                            aWS = Split(LineStripSpace(sLine), ",")
                            For n = 0 To 3
                                nWS = nWS + 1
                                ReDim Preserve WS2(nWS - 1)
                                WS2(nWS - 1) = aWS(n)
                            Next
                        End If
                    Case "ACTIVEWSEXTENTS"
                        If InStr(sLine, ":") <= 0 Then
                            'Array for the extent of the active flow
                            aWS = Split(LineStripSpace(sLine), ",")
                            ' Filled the same way as the water surface extents: four values per
                            ' line, one line per profile, read back by position.
                            For n = 0 To 3
                                nAW = nAW + 1
                                ReDim Preserve aRV2(nAW - 1)
                                aRV2(nAW - 1) = aWS(n)
                            Next
                        End If
                    ' This case takes over reading. Its loop starts on the PROFILEID: line and
                    ' runs until END: or SURFACELINE:, so per-profile blocks must come after every
                    ' other cross-section key except the surface line. Each PROFILEID: line sets
                    ' sPF, and the point lines under VELOCITIES, ICETHICKNESS, SHEARSTRESS and
                    ' STREAMPOWER are stored with that sPF alongside.
                    Case "PROFILEID"
                        'Start processing each individual profile.  

                        Do Until UCase(LineStripAll(sLine)) = "END:" Or UCase(LineStripAll(sLine)) = "SURFACELINE:"

                            If InStr(sLine, ":") > 0 Then
                                nPos = InStr(sLine, ":")
                                ln1 = Trim(Left(sLine, nPos - 1))
                                ln2 = Trim(Right(sLine, Len(sLine) - nPos))
                            End If
                            ' sPF is the raw text after the colon. The writers compare it to
                            ' _ProfileNames, so it must equal a header profile name exactly for
                            ' its values to be written.
                            If UCase(LineStripAll(ln1)) = "PROFILEID" Then sPF = ln2
                            Select Case UCase(LineStripAll(ln1))

                                Case "VELOCITIES"
                                    'Velocity values start on the next line after PROFILEID:
                                    'Profile number goes along with each value.
                                    If InStr(sLine, ":") <= 0 Then
                                        ' '0.25, 3.1' stores along-fraction 0.25 and value 3.1
                                        ' under the current profile. Ice, shear and power below
                                        ' follow the same pattern.
                                        ARRY = Split(LineStripSpace(sLine), ",")
                                        nVel = nVel + 1
                                        ReDim Preserve VelPF(nVel - 1)
                                        ReDim Preserve VelAlongF(nVel - 1)
                                        ReDim Preserve VelValue(nVel - 1)
                                        VelPF(nVel - 1) = sPF
                                        VelAlongF(nVel - 1) = ARRY(0)
                                        VelValue(nVel - 1) = ARRY(1)

                                    End If

                                Case "ICETHICKNESS"
                                    If InStr(sLine, ":") <= 0 Then
                                        ARRY = Split(LineStripSpace(sLine), ",")
                                        nIce = nIce + 1
                                        ReDim Preserve IcePF(nIce - 1)
                                        ReDim Preserve IceAlongF(nIce - 1)
                                        ReDim Preserve IceValue(nIce - 1)
                                        IcePF(nIce - 1) = sPF
                                        IceAlongF(nIce - 1) = ARRY(0)
                                        IceValue(nIce - 1) = ARRY(1)

                                    End If

                                Case "SHEARSTRESS"
                                    If InStr(sLine, ":") <= 0 Then
                                        ARRY = Split(LineStripSpace(sLine), ",")
                                        nSh = nSh + 1
                                        ReDim Preserve ShearPF(nSh - 1)
                                        ReDim Preserve ShearAlongF(nSh - 1)
                                        ReDim Preserve ShearValue(nSh - 1)
                                        ShearPF(nSh - 1) = sPF
                                        ShearAlongF(nSh - 1) = ARRY(0)
                                        ShearValue(nSh - 1) = ARRY(1)

                                    End If
                                Case "STREAMPOWER"
                                    If InStr(sLine, ":") <= 0 Then
                                        ARRY = Split(LineStripSpace(sLine), ",")
                                        nSP = nSP + 1
                                        ReDim Preserve PowerPF(nSP - 1)
                                        ReDim Preserve PowerAlongF(nSP - 1)
                                        ReDim Preserve PowerValue(nSP - 1)
                                        PowerPF(nSP - 1) = sPF
                                        PowerAlongF(nSP - 1) = ARRY(0)
                                        PowerValue(nSP - 1) = ARRY(1)
                                    End If

                            End Select
                            sLine = ReadNextLine()
                            ' Records that sLine already holds an unprocessed line. When the loop
                            ' exits, that line is the END: or SURFACELINE: line that stopped it.
                            Done = True
                        Loop

                End Select
                ' The outer read is skipped after the PROFILEID loop, so the outer loop tests the
                ' line that loop stopped on. END: ends the cross section, and SURFACELINE: becomes
                ' the key for the surface points that follow. Done is then cleared for the next
                ' pass.
                If Done = False Then sLine = ReadNextLine()
                Done = False
            Loop
        Catch xsError As Exception
            ' The cross section gathered so far is still written, and ProcessXSs continues from
            ' wherever the reader stopped.
            MsgBox("Error processing CROSS SECTION information." + vbCrLf + "Last line read, Line: " + _
            LineNumber.ToString + vbCrLf + xsError.Message, MsgBoxStyle.Exclamation)
        End Try

        Try
            ' Only the stream and reach IDs are escaped. The remaining values are written as
            ' parsed.
            fileWrite.WriteLine(s2 + s2 + s2 + "<StreamID>" + Security.SecurityElement.Escape(sStream) + "</StreamID>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<ReachID>" + Security.SecurityElement.Escape(sReach) + "</ReachID>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<Interp>" + sInterp + "</Interp>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<Station>" + sStation + "</Station>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<NodeName>" + sNodeName + "</NodeName>")

            fileWrite.WriteLine(s2 + s2 + s2 + "<CutLine>")
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Part>")
            For n = 0 To nLL - 1
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + CLxU(n) + Chr(34) + _
                    " Y=" + Chr(34) + CLyU(n) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</Part>")
            fileWrite.WriteLine(s2 + s2 + s2 + "</CutLine>")

            fileWrite.WriteLine(s2 + s2 + s2 + "<BankPositions Left=" + Chr(34) + SLpr(0) + Chr(34) + _
                    " Right=" + Chr(34) + SLpr(1) + Chr(34) + "/>")

            ' Written only when REACHLENGTHS supplied values, because the empty first slot marks
            ' its absence.
            If SLlen(0) <> "" Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<ReachLengths Left=" + Chr(34) + SLlen(0) + Chr(34) + _
                        " Center=" + Chr(34) + SLlen(1) + Chr(34) + _
                        " Right=" + Chr(34) + SLlen(2) + Chr(34) + "/>")
            End If

            fileWrite.WriteLine(s2 + s2 + s2 + "<WaterElevations>")
            ' One WaterElevation per header profile, reading WPr by profile index.
            For n = 0 To _nProfiles - 1
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<WaterElevation ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + _
                        " Value=" + Chr(34) + WPr(n) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + s2 + "</WaterElevations>")

            If nWS > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<WaterSurfaceExtents>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<WaterSurfaceExtent ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' Profile n's two points come from WS2 indices 4n to 4n+3. With n = 1, the
                    ' first point is WS2(4), WS2(5) and the second is WS2(6), WS2(7).
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + WS2(n * 4 + 0) + Chr(34) + " Y=" + Chr(34) + WS2(n * 4 + 1) + Chr(34) + "/>")
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + WS2(n * 4 + 2) + Chr(34) + " Y=" + Chr(34) + WS2(n * 4 + 3) + Chr(34) + "/>")
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</WaterSurfaceExtent>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</WaterSurfaceExtents>")
            End If

            If nAW > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<ActiveWSExtents>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<ActiveWSExtent ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' Same four-values-per-profile layout as the water surface extents, read from
                    ' aRV2.
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + aRV2(n * 4 + 0) + Chr(34) + " Y=" + Chr(34) + aRV2(n * 4 + 1) + Chr(34) + "/>")
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + aRV2(n * 4 + 2) + Chr(34) + " Y=" + Chr(34) + aRV2(n * 4 + 3) + Chr(34) + "/>")
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</ActiveWSExtent>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</ActiveWSExtents>")
            End If

            If nVel > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<Velocities>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<VelocityValues ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' For each header profile, every velocity entry is scanned, and those whose
                    ' stored profile ID equals that profile's name are written. A profile with no
                    ' match gets an empty VelocityValues element.
                    For ic = 0 To nVel - 1
                        If _ProfileNames(n) = VelPF(ic) Then
                            fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Velocity AlongF=" + Chr(34) + VelAlongF(ic) + Chr(34) + " Value=" + Chr(34) + VelValue(ic) + Chr(34) + "/>")
                        End If
                    Next
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</VelocityValues>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</Velocities>")
            End If

            If nIce > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<IceThicknessData>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<IceThicknessValues ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' Same name matching as for velocities, applied to the ice thickness entries.
                    For ic = 0 To nIce - 1
                        If _ProfileNames(n) = IcePF(ic) Then
                            fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<IceThickness AlongF=" + Chr(34) + IceAlongF(ic) + Chr(34) + " Value=" + Chr(34) + IceValue(ic) + Chr(34) + "/>")
                        End If
                    Next
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</IceThicknessValues>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</IceThicknessData>")
            End If

            If nSh > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<ShearStressData>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<ShearStressValues ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' Same name matching as for velocities, applied to the shear stress entries.
                    For ic = 0 To nSh - 1
                        If _ProfileNames(n) = ShearPF(ic) Then
                            fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<ShearStress AlongF=" + Chr(34) + ShearAlongF(ic) + Chr(34) + " Value=" + Chr(34) + ShearValue(ic) + Chr(34) + "/>")
                        End If
                    Next
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</ShearStressValues>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</ShearStressData>")
            End If

            If nSP > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<StreamPowerData>")
                For n = 0 To _nProfiles - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<StreamPowerValues ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + ">")
                    ' Same name matching as for velocities, applied to the stream power entries.
                    For ic = 0 To nSP - 1
                        If _ProfileNames(n) = PowerPF(ic) Then
                            fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<StreamPower AlongF=" + Chr(34) + PowerAlongF(ic) + Chr(34) + " Value=" + Chr(34) + PowerValue(ic) + Chr(34) + "/>")
                        End If
                    Next
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</StreamPowerValues>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</StreamPowerData>")
            End If

            ' The surface line is written only when at least one X,Y,Z point was stored.
            If nTopo > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<SurfaceLine>")
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Part>")
                For n = 0 To nTopo - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + CLxTopo(n) + Chr(34) + " Y=" + Chr(34) + CLyTopo(n) + Chr(34) + " Z=" + Chr(34) + CLzTopo(n) + Chr(34) + "/>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</Part>")
                fileWrite.WriteLine(s2 + s2 + s2 + "</SurfaceLine>")
            End If

            If nNV > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<NValues>")
                For n = 0 To nNV - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<NValue Fraction=" + Chr(34) + NV1(n) + Chr(34) + _
                                                        " NValue=" + Chr(34) + NV2(n) + Chr(34) + "/>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</NValues>")
            End If

            If nLv > 0 Then
                ' Levees and ineffective areas are written as flat sibling elements with no
                ' wrapper, one per stored entry.
                For n = 0 To nLv - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + "<Levee LeveeID=" + Chr(34) + nRf(n) + Chr(34) + " AlongF=" + Chr(34) + nPr(n) + Chr(34) + " Elevation=" + Chr(34) + nElev(n) + Chr(34) + "/>")
                Next
            End If

            If nIA > 0 Then
                For n = 0 To nIA - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + "<IneffectiveArea BegFrac=" + Chr(34) + nIA1(n) + Chr(34) + _
                                                                    " EndFrac=" + Chr(34) + nIA2(n) + Chr(34) + "/>")
                Next
            End If

            fileWrite.WriteLine(s2 + s2 + "</CrossSection>")
        Catch EX As Exception
            MsgBox("Error writing CROSS SECTION information." + vbCrLf + EX.Message, MsgBoxStyle.Exclamation)
            ' Write errors are rethrown up through ProcessXSs to ConvertSDF2XML, which closes both
            ' files.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Wraps every PROFILELIMITS: block in one BoundingPolygons element, with each block read
    ''' through its END: line by ProcessABoundary. Lines up to ENDBOUNDS: that start no block are
    ''' skipped.
    ''' </summary>
    Private Sub ProcessBounds()
        'Start reading bounds information
        ' Profile limits
        fileWrite.WriteLine(s2 + "<BoundingPolygons>")
        Dim sLine As String
        sLine = ReadNextLine()
        Do While UCase(LineStripAll(sLine)) <> "ENDBOUNDS:"
            If UCase(LineStripAll(sLine)) = "PROFILELIMITS:" Then
                ProcessABoundary()
            End If
            sLine = ReadNextLine()
        Loop
        fileWrite.WriteLine(s2 + "</BoundingPolygons>")
    End Sub
    ''' <summary>
    ''' Reads one profile-limits block. PROFILEID: lines set the profile, each POLYGON: line starts
    ''' a new polygon number, and every line without a colon is a point tagged with the current
    ''' polygon number. After the block, one BoundingPolygon is written with the points grouped by
    ''' that number.
    ''' </summary>
    Private Sub ProcessABoundary()

        'Declare generic variables
        Dim sLine, ln1, ln2, sPF As String
        Dim nPos As Integer
        Dim ARRY() As String
        Dim MyPolyX(0) As String
        Dim MyPolyY(0) As String
        Dim MyPolyPF(0) As String
        Dim MyPolyN(0) As Integer
        Dim nMyPoly, nMyPolyPF, nPF As Integer
        nMyPoly = 0
        nMyPolyPF = 0
        sLine = ReadNextLine()
        sPF = ""
        ReDim ARRY(1)
        Try
            Do While UCase(LineStripAll(sLine)) <> "END:"
                If InStr(sLine, ":") > 0 Then
                    nPos = InStr(sLine, ":")
                    ln1 = Trim(Left(sLine, nPos - 1))
                    ln2 = Trim(Right(sLine, Len(sLine) - nPos))
                    If UCase(LineStripAll(ln1)) = "PROFILEID" Then sPF = ln2
                    ' nMyPoly counts POLYGON: lines, so the first polygon is number 1. Points read
                    ' before any POLYGON: line keep 0 and match no polygon when written.
                    If UCase(LineStripAll(ln1)) = "POLYGON" Then nMyPoly = nMyPoly + 1
                Else    'The points do not have elevation! The Z value canot be used to track bound polys.
                    ' Any line without a colon is taken as a point. '3470044.8, 696965.7' gives X
                    ' and Y, and all four parallel arrays grow by one slot.
                    ARRY = Split(LineStripSpace(sLine), ",")
                    nMyPolyPF = nMyPolyPF + 1
                    ReDim Preserve MyPolyX(nMyPolyPF - 1)
                    ReDim Preserve MyPolyY(nMyPolyPF - 1)
                    ReDim Preserve MyPolyPF(nMyPolyPF - 1)
                    ReDim Preserve MyPolyN(nMyPolyPF - 1)
                    MyPolyX(nMyPolyPF - 1) = ARRY(0)
                    MyPolyY(nMyPolyPF - 1) = ARRY(1)
                    MyPolyPF(nMyPolyPF - 1) = sPF
                    MyPolyN(nMyPolyPF - 1) = nMyPoly
                End If
                sLine = ReadNextLine()
            Loop
        Catch boundEx As Exception
            MsgBox("Error processing BOUNDS information." + vbCrLf + "Last line read, Line: " + LineNumber.ToString + vbCrLf + boundEx.Message, MsgBoxStyle.Exclamation)
        End Try


        Try
            '<!-- Bounds section for the upstream limit 'BeginBounds' -->
            Dim nPF0 As Integer
            Dim found As Boolean = False

            ' Finds the header index of sPF, the last PROFILEID value read in the block. If
            ' several names match, the last one wins. With no match, found stays False and nothing
            ' is written for this block.
            For nPF0 = 0 To _nProfiles - 1
                'Check if the Polygon array has points for this profile
                If sPF = _ProfileNames(nPF0) Then
                    nPF = nPF0  'The profile is nPF
                    found = True
                End If
            Next

            If found Then
                fileWrite.WriteLine(s2 + s2 + "<BoundingPolygon ProfileID = " + Chr(34) + _ProfileIDs(nPF) + Chr(34) + ">")
                fileWrite.WriteLine(s2 + s2 + s2 + "<Polygons>")
                Dim nP, nPp As Integer
                If nMyPoly > 0 Then
                    For nP = 0 To nMyPoly - 1
                        fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Polygon>")
                        fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Part>")
                        ' Each polygon scans all stored points and keeps those whose 1-based
                        ' number equals nP + 1. With three points after the first POLYGON: and
                        ' four after the second, polygon 0 gets three points and polygon 1 gets
                        ' four, each in file order.
                        For nPp = 0 To nMyPolyPF - 1
                            If MyPolyN(nPp) - 1 = nP Then
                                fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + MyPolyX(nPp) _
                                          + Chr(34) + " Y=" + Chr(34) + MyPolyY(nPp) + Chr(34) + "/>")
                            End If
                        Next
                        fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "</Part>")
                        fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</Polygon>")
                    Next
                End If

                fileWrite.WriteLine(s2 + s2 + s2 + "</Polygons>")
                fileWrite.WriteLine(s2 + s2 + "</BoundingPolygon>")
            End If

        Catch EX As Exception
            MsgBox("Error writing BOUNDS information." + vbCrLf + EX.Message, MsgBoxStyle.Exclamation)
            ' Rethrown to ConvertSDF2XML, because ProcessBounds has no Try of its own.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' A line whose stripped text starts with SAID opens a storage area. That line is passed to
    ''' ProcessAStorageArea as its first line, since it has already been read and holds the area's
    ''' ID. Other lines up to ENDSTORAGEAREAS: are skipped.
    ''' </summary>
    Private Sub ProcessStorageAreas()
        fileWrite.WriteLine(s2 + "<StorageAreas>")
        Dim sLine As String
        sLine = ReadNextLine()
        Do While UCase(LineStripAll(sLine)) <> "ENDSTORAGEAREAS:"
            If UCase(Left(LineStripAll(sLine), 4)) = "SAID" Then
                ProcessAStorageArea(sLine)
            End If
            sLine = ReadNextLine()
        Loop
        fileWrite.WriteLine(s2 + "</StorageAreas>")
    End Sub
    ''' <summary>
    ''' Parses one storage area from its SAID line through its END: line and writes a StorageArea
    ''' element. As in the cross-section parser, a point line takes the key of the keyed line above
    ''' it.
    ''' </summary>
    Private Sub ProcessAStorageArea(ByVal sLineIn As String)
        'Declare generic variables
        Dim nPos, n As Integer
        Dim SA_lineN As String = ""
        Dim SA_lineV As String = ""
        nPos = 0
        ' storage area parameters
        Dim sSA_ID As String = ""
        Dim ARRY() As String
        Dim SWE(0) As String
        Dim sSAPx(0), sSAPy(0) As String
        Dim nSAP As Integer = 0
        Dim SAEx(0), SAEy(0) As String
        Dim nSAE As Integer = 0
        Dim STx(0), STy(0), STz(0) As String
        Dim nST As Integer = 0
        Try
            Do While UCase(LineStripAll(sLineIn)) <> "END:"
                If InStr(sLineIn, ":") > 0 Then
                    nPos = InStr(sLineIn, ":")
                    SA_lineN = Trim(Left(sLineIn, nPos - 1))
                    SA_lineV = Trim(Right(sLineIn, Len(sLineIn) - nPos))
                End If
                Select Case UCase(LineStripAll(SA_lineN))
                    Case "SAID"
                        ' The ID is cleaned with LineStripWild, so listed punctuation becomes
                        ' underscores.
                        sSA_ID = LineStripWild(SA_lineV)
                    Case "WATERELEVATION"
                        ' SWE gets _nProfiles + 1 slots and takes the first _nProfiles
                        ' comma-separated values in profile order. The writer reads SWE by profile
                        ' index.
                        ReDim Preserve SWE(_nProfiles)
                        ARRY = Split(SA_lineV, ",")
                        For n = 0 To _nProfiles - 1
                            SWE(n) = ARRY(n)
                        Next
                    Case "POLYGON"
                        ' Points under POLYGON: are X,Y pairs forming the area's outline in file
                        ' order.
                        If InStr(LineStripAll(sLineIn), ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLineIn), ",")
                            nSAP = nSAP + 1
                            ReDim Preserve sSAPx(nSAP - 1)
                            ReDim Preserve sSAPy(nSAP - 1)
                            sSAPx(nSAP - 1) = ARRY(0)
                            sSAPy(nSAP - 1) = ARRY(1)
                        End If
                    Case "ELEVATIONVOLUME"
                        ' Each elevation-volume line is an elevation,volume pair, written later as
                        ' one Point per pair.
                        If InStr(LineStripAll(sLineIn), ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLineIn), ",")
                            nSAE = nSAE + 1
                            ReDim Preserve SAEx(nSAE - 1)
                            ReDim Preserve SAEy(nSAE - 1)
                            SAEx(nSAE - 1) = ARRY(0)
                            SAEy(nSAE - 1) = ARRY(1)
                        End If
                    Case "TERRAIN"
                        ' Terrain points are X,Y,Z triples.
                        If InStr(LineStripAll(sLineIn), ":") <= 0 Then
                            ARRY = Split(LineStripSpace(sLineIn), ",")
                            nST = nST + 1
                            ReDim Preserve STx(nST - 1)
                            ReDim Preserve STy(nST - 1)
                            ReDim Preserve STz(nST - 1)
                            STx(nST - 1) = ARRY(0)
                            STy(nST - 1) = ARRY(1)
                            STz(nST - 1) = ARRY(2)
                        End If
                End Select
                ' sLineIn doubles as the read cursor, so the SAID line is parsed on the first pass
                ' and each later pass reads a fresh line.
                sLineIn = ReadNextLine()
            Loop
        Catch saExcp As Exception
            MsgBox("Error processing STORAGE AREA information." + vbCrLf + "Last line read, Line: " + LineNumber.ToString() + vbCrLf + saExcp.Message, MsgBoxStyle.Exclamation)
        End Try

        Try
            fileWrite.WriteLine(s2 + s2 + "<StorageArea>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<StorageAreaID>" + sSA_ID + "</StorageAreaID>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<WaterElevations>")
            For n = 0 To _nProfiles - 1
                ' One WaterElevation per header profile, in the same layout the cross sections
                ' use.
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<WaterElevation ProfileID=" + Chr(34) + _ProfileIDs(n) + Chr(34) + _
                        " Value=" + Chr(34) + SWE(n) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + s2 + "</WaterElevations>")
            fileWrite.WriteLine(s2 + s2 + s2 + "<Polygon>")
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Part>")
            For n = 0 To nSAP - 1
                fileWrite.WriteLine(s2 + s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + sSAPx(n) + Chr(34) + " Y=" + Chr(34) + sSAPy(n) + Chr(34) + "/>")
            Next
            fileWrite.WriteLine(s2 + s2 + s2 + s2 + "</Part>")
            fileWrite.WriteLine(s2 + s2 + s2 + "</Polygon>")

            ' The elevation-volume and terrain elements are written only when points were stored.
            ' The polygon is always written, even when empty.
            If nSAE > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<ElevationVolume>")
                For n = 0 To nSAE - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Point Elevation=" + Chr(34) + SAEx(n) + Chr(34) + " Volume=" + Chr(34) + SAEy(n) + Chr(34) + "/>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</ElevationVolume>")
            End If

            If nST > 0 Then
                fileWrite.WriteLine(s2 + s2 + s2 + "<Terrain>")
                For n = 0 To nST - 1
                    fileWrite.WriteLine(s2 + s2 + s2 + s2 + "<Point X=" + Chr(34) + STx(n) + Chr(34) + " Y=" + Chr(34) + STy(n) + Chr(34) + " Z=" + Chr(34) + STz(n) + Chr(34) + "/>")
                Next
                fileWrite.WriteLine(s2 + s2 + s2 + "</Terrain>")
            End If

            fileWrite.WriteLine(s2 + s2 + "</StorageArea>")
        Catch EX As Exception
            MsgBox("Error writing STORAGE AREA information." + vbCrLf + EX.Message, MsgBoxStyle.Exclamation)
            Throw
        End Try
    End Sub
    'FUNCTIONS
    Private Function GenerateRASProfileNameID(ByVal pfID As Integer) As String
        'HEC-RAS GIS Shapefiles
        'P_ProfileNameID = "P" + Padded Profile Index
        'P_ProfileName = Profile Name from HEC-RAS
        'P_ProfileAlias = cleaned up and shortened (<16 character) Profile Name
        Dim sReturn = pfID.ToString()
        ' Pads with leading zeros to at least three digits. 7 becomes '007' and then 'P007', while
        ' 1234 gives 'P1234'.
        While sReturn.Length < 3
            sReturn = "0" + sReturn
        End While
        sReturn = "P" + sReturn
        Return sReturn
    End Function
    Private Function GenerateRASProfileAlias(ByVal pf As String) As String
        'Rules 1. Only 16 Character
        '2. Invalid characters & ! @ # $ % ^ & * ( ) - + = { } | [ ] \ : ; " ' < > , ? / and space 
        'Handle underscore when it starts the word and yet is a valid character and therefore we might end-up with A__Bc
        Dim nPos, nLen As Integer

        ' Builds an alias of at most 16 characters. Ampersands and spaces become underscores,
        ' LineStripAll removes the listed punctuation, the result is cut to 16 characters, and
        ' underscores are peeled off both ends. 'Peak Flow 2-yr event' becomes
        ' 'Peak_Flow_2-yr_event', then 'Peak_Flow_2yr_event' (19 characters), then
        ' 'Peak_Flow_2yr_ev'. Repeated inner underscores are kept.
        nLen = 16
        pf = Replace(pf, "&", "_")
        ' Spaces must become underscores before LineStripAll runs, because LineStripAll would
        ' delete them and join the words.
        pf = LineReplaceSpace(pf)
        pf = LineStripAll(pf)
        ' The cut happens before the end underscores are peeled, so the final alias can be shorter
        ' than 16 characters.
        If pf.Length > nLen Then pf = Left(pf, nLen)
        nPos = pf.Length
        ' Drops one trailing underscore per pass. The loop stops at the first other character, or
        ' when the string is empty, since Right of an empty string is empty.
        Do While Right(pf, 1) = "_"
            nPos = nPos - 1
            pf = Left(pf, nPos)
        Loop
        nPos = pf.Length
        ' Right with a length one less than the current one drops the first character each pass.
        ' An all-underscore name ends as an empty string.
        Do While Left(pf, 1) = "_"
            nPos = nPos - 1
            pf = Right(pf, nPos)
        Loop

        Return pf
    End Function
    ''' <summary>
    ''' Used only by GenerateRASProfileAlias, so that spaces survive LineStripAll as word
    ''' separators.
    ''' </summary>
    Private Function LineReplaceSpace(ByVal sLine As String) As String
        sLine = Replace(sLine, " ", "_")
        Return sLine
    End Function
    ''' <summary>
    ''' Removes tabs and spaces everywhere so numeric lists split on commas need no trimming.
    ''' '1.5,&lt;tab&gt; 2.0' becomes '1.5,2.0'.
    ''' </summary>
    Private Function LineStripSpace(ByVal sLine As String) As String
        sLine = Replace(sLine, vbTab, "")
        sLine = Replace(sLine, " ", "")
        Return sLine
    End Function
    ''' <summary>
    ''' Removes whitespace and the listed punctuation, but keeps colons and underscores, to
    ''' normalise keys and section markers. 'End Cross-Sections:' becomes 'EndCrossSections:', which
    ''' upper-cased matches ENDCROSSSECTIONS:. The same stripping applies to aliases, where '1.5 yr'
    ''' loses its dot and becomes '15_yr'.
    ''' </summary>
    Private Function LineStripAll(ByVal sLine As String) As String
        sLine = Replace(sLine, vbTab, "")
        sLine = Replace(sLine, " ", "")
        sLine = Replace(sLine, "-", "")
        sLine = Replace(sLine, "#", "")
        sLine = Replace(sLine, ".", "")
        sLine = Replace(sLine, "!", "")
        sLine = Replace(sLine, "@", "")
        sLine = Replace(sLine, "$", "")
        sLine = Replace(sLine, "%", "")
        sLine = Replace(sLine, "^", "")
        sLine = Replace(sLine, "&", "")
        sLine = Replace(sLine, "*", "")
        sLine = Replace(sLine, Chr(34), "")
        Return sLine
    End Function
    ''' <summary>
    ''' Replaces the listed punctuation with underscores instead of removing it, and removes tabs.
    ''' Spaces, dashes and dots are kept.
    ''' </summary>
    Private Function LineStripWild(ByVal sLine As String) As String
        sLine = Replace(sLine, vbTab, "")
        sLine = Replace(sLine, "#", "_")
        sLine = Replace(sLine, "!", "_")
        sLine = Replace(sLine, "@", "_")
        sLine = Replace(sLine, "$", "_")
        sLine = Replace(sLine, "%", "_")
        sLine = Replace(sLine, "^", "_")
        sLine = Replace(sLine, "&", "_")
        sLine = Replace(sLine, "*", "_")
        Return sLine
    End Function
    ''' <summary>
    ''' Returns the next non-blank line, trimmed, or an empty string when only blank lines are
    ''' left. Called with nothing left to read, it raises EndOfStreamException, so a section that
    ''' lacks its END marker stops instead of waiting for it. LineNumber grows by one per call, so
    ''' the line shown in error messages counts reads and leaves out skipped blank lines.
    ''' </summary>
    Private Function ReadNextLine() As String
        Dim sLine As String
        LineNumber = LineNumber + 1
        ' The check comes after the increment, so the count also grows on the call that throws.
        If fileRead.EndOfStream Then Throw New IO.EndOfStreamException()
        Try
            sLine = Trim(fileRead.ReadLine())
            ' Blank and whitespace-only lines are skipped. The loop stops at the last line even
            ' when that line is blank, which is when an empty string comes back.
            Do While sLine = "" And fileRead.EndOfStream = False
                sLine = Trim(fileRead.ReadLine())
            Loop
        Catch EX As Exception
            MsgBox("Failed to read from file at line: " + LineNumber.ToString, MsgBoxStyle.OkOnly)
            ' The error is shown and rethrown, so the calling section's own Catch, or
            ' ConvertSDF2XML's, decides what happens next.
            Throw
        End Try
        Return sLine
    End Function
End Class
