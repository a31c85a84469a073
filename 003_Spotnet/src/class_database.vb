Imports System.IO, System.Text

Class cDatabase


    ''' <summary>
    ''' Lookup lists filled by LoadFastCats and read by TranslateInfo, indexed by subcategory
    ''' number; Cat0 is for Documentaires_films, Cat1 for Muziek, Cat2 for Publicatie and Cat3 for
    ''' Applicaties.
    ''' </summary>
    Private Cat0 As List(Of String)
    Private Cat1 As List(Of String)
    Private Cat2 As List(Of String)
    Private Cat3 As List(Of String)
    ''' <summary>
    ''' Polled once per line by LoadDatabase; set by DoCancel or by a pending worker cancellation.
    ''' </summary>
    Private WantsCancel As Boolean

    Friend Function LoadDatabase(ByVal sFile As String, ByRef CallbackStatus As Status, ByRef SeekInfo As cLoadInfo, ByRef CallbackWorker As System.ComponentModel.BackgroundWorker) As DataTable

        Dim out As DataTable
        Dim vContent() As String
        Dim UtcOffset As Integer = 0
        Dim sLine As String
        Dim hCat As Integer
        Dim hSize As Integer
        Dim FileID As Integer
        Dim SpotId As Long
        Dim ID As Integer
        Dim vCats() As String
        Dim StopPos As Long
        Dim sTitle As String
        Dim DelID As Long
        Dim bEro As Boolean = False
        Dim LastStat As Long

        Dim encoder As Encoding = System.Text.Encoding.UTF8
        Dim dbPosition As Int64 = 0

        Dim fileSize As Int64
        SpotId = 0
        ID = 0
        LastStat = 0
        Dim ToDelete As List(Of Long) = New List(Of Long)
        Dim TmpResult As List(Of DataRow) = New List(Of DataRow)
        Dim idlist As Dictionary(Of Long, Integer) = New Dictionary(Of Long, Integer)
        Dim uPos As Long
        Dim bOverlap As Integer
        Dim lFactor As Single
        Dim bShowSpot As Boolean = True
        '-----------------------
        Dim bShowAdult As Boolean = My.Settings.ShowAdult
        WantsCancel = False
        ' The lists must be rebuilt before any row is added, because TranslateInfo reads them for
        ' every spot.
        LoadFastCats()
        out = sModule.CreateDB()
        out.BeginLoadData()
        If Len(sFile) = 0 Then Return Nothing
        Using sr As New StreamReader(sFile, System.Text.Encoding.UTF8)
        fileSize = sModule.GetFileSize(sFile)
        UtcOffset = TimeZoneInfo.Local.GetUtcOffset(DateTime.Now).TotalSeconds 'Tijdzone en zomertijd

        uPos = SeekInfo.UpdatePos
        ' Backs up 4 bytes (never below byte 1) and discards the rest of that partial line so
        ' reading starts on a line boundary; for example, SeekPos 100 becomes 96, and a 3-byte
        ' remainder moves it to 96+3+2=101.
        If SeekInfo.SeekPos > 0 Then
            If SeekInfo.SeekPos < 5 Then SeekInfo.SeekPos = 5
            SeekInfo.SeekPos = SeekInfo.SeekPos - 4
            sr.BaseStream.Seek(SeekInfo.SeekPos, SeekOrigin.Begin)
            Dim sDummy As String = sr.ReadLine
            SeekInfo.SeekPos += System.Text.Encoding.UTF8.GetByteCount(sDummy) + 2
        End If
        If SeekInfo.SeekPos <> 0 Then
            ' Progress is measured against the bytes left after the seek point, because dbPosition
            ' counts from zero from here on.
            fileSize = fileSize - SeekInfo.SeekPos
        End If
        If SeekInfo.StopPos > 0 Then fileSize = SeekInfo.StopPos


        StopPos = SeekInfo.StopPos
        While Not sr.EndOfStream
            sLine = sr.ReadLine()
            ' The +2 counts a CR LF line ending, so the count matches the file only for files that
            ' use CRLF.
            dbPosition += encoder.GetByteCount(sLine) + 2
            ' Scales progress to 0..99; at 500 of 1000 bytes lFactor is 49.5, Fix gives 49, and 50
            ' is reported, only when the whole percent changes.
            lFactor = (dbPosition / fileSize) * 99
            If Fix(lFactor) <> LastStat Then
                LastStat = Fix(lFactor)
                If Not CallbackStatus Is Nothing Then CallbackStatus.ProgressChanged("", 1 + LastStat)
                If Not (CallbackWorker Is Nothing) Then
                    CallbackWorker.ReportProgress(1 + LastStat)
                    If (CallbackWorker.CancellationPending) Then WantsCancel = True
                End If
            End If
            If Len(sLine) > 0 Then
                vContent = Split(sLine, vbTab)
                ' A usable line has at least ten tab-separated fields: 0 size, 1 file id, 2 kind,
                ' 3 category, 4 subcategory, 9 title.
                If UBound(vContent) >= 9 Then
                    sTitle = vContent(9)
                    hCat = CInt(vContent(2))
                    hSize = CInt(vContent(0))
                    FileID = CInt(vContent(1))

                    ' Kind 2 marks a command line; any other value is a spot.
                    If hCat <> 2 Then 'NEW SPOT
                        bOverlap = 0
                        If uPos > 0 Then
                            ' Spots at or past UpdatePos-1 bytes are flagged 1 in the overlap
                            ' column.
                            If dbPosition >= (uPos - 1) Then bOverlap = 1
                        End If

                        bShowSpot = True
                        bEro = (IsEro(CInt(vContent(3)), vContent(7)) = 1)
                        ' With adult content hidden, spots that IsEro flags are skipped entirely.
                        If Not bShowAdult Then bShowSpot = Not bEro
                        If bShowSpot Then
                            ' The key is size plus file id, so only the first spot with a given
                            ' sum is kept; for example, size 1000 with file id 50 gives 1050.
                            SpotId = CLng(hSize) + FileID
                            If Not idlist.ContainsKey(SpotId) Then
                                ' The date column is EPOCH plus the file id in seconds plus the
                                ' local UTC offset.
                                out.Rows.Add(hSize, FileID, hCat, CInt(vContent(3)), CInt(vContent(4)), vContent(5), vContent(6), vContent(7), vContent(8), sTitle, bOverlap, sModule.EPOCH.AddSeconds(FileID + UtcOffset), sModule.TranslateCatShort(CInt(vContent(3)), CInt(vContent(4))), CInt(IIf(bEro, 1, 0)), sModule.StripChar(vContent(5), False), TranslateInfo(CInt(vContent(3)), vContent(7)))
                                ' ID equals the new row's index, because rows are only appended
                                ' during the loop.
                                idlist.Add(SpotId, ID)
                                ID += 1
                            End If
                        End If
                    Else  'COMMAND
                        ' Command text is a verb and an argument separated by a space, for example
                        ' "delete 1050".
                        If vContent(5).Length > 2 Then
                            vCats = Split(vContent(5), " ")
                            If UBound(vCats) > 0 Then
                                Select Case vCats(0).ToLower
                                    Case "server" : My.Settings.SignServer = vCats(1) : My.Settings.Save()
                                    ' Deletes are only collected here and applied after reading,
                                    ' so a delete can come before the spot it names.
                                    Case "delete" : If IsNumeric(vCats(1)) Then ToDelete.Add(CLng(Val(vCats(1))))
                                    ' The version setting is saved only when the new value is
                                    ' higher; the invariant culture means a dot is the decimal
                                    ' separator.
                                    Case "version" : If Single.Parse(vCats(1), System.Globalization.NumberFormatInfo.InvariantInfo) - My.Settings.LatestVersion > 0 Then My.Settings.LatestVersion = Single.Parse(vCats(1), System.Globalization.NumberFormatInfo.InvariantInfo) : My.Settings.Save()
                                End Select
                            End If
                        End If
                    End If
                End If
            End If

            If StopPos > 0 Then
                ' StopPos is compared with bytes read since the start point, not with the absolute
                ' file offset.
                If dbPosition >= StopPos Then Exit While
            End If

            If WantsCancel Then
                Exit While
            End If

        End While
        End Using

        ' Rows are gathered first and removed afterwards, because removing during the lookup would
        ' shift the indexes stored in idlist.
        For Each DelID In ToDelete
            If idlist.ContainsKey(DelID) Then
                TmpResult.Add(out.Rows(idlist(DelID)))
                idlist.Remove(DelID)
            End If
        Next
        For Each tmpRow As DataRow In TmpResult
            out.Rows.Remove(tmpRow)
        Next
        If Not CallbackStatus Is Nothing Then CallbackStatus.ProgressChanged("Database sluiten...", 100)
        out.EndLoadData()
        ' A cancelled load returns Nothing even though rows were built.
        If WantsCancel Then
            Return Nothing
        Else
            Return out
        End If
    End Function

    ''' <summary>
    ''' Returns 1 only for Documentaires_films spots whose code list contains d23| to d26|; every
    ''' other spot gives 0.
    ''' </summary>
    Private Function IsEro(ByVal hCat As Long, ByRef sVal As String) As Long
        If hCat <> SpotCategories.Documentaires_films Then Return 0
        If sVal.Contains("d23|") Then Return 1
        If sVal.Contains("d24|") Then Return 1
        If sVal.Contains("d25|") Then Return 1
        If sVal.Contains("d26|") Then Return 1
        Return 0
    End Function
    ''' <summary>
    ''' LoadDatabase clears the flag when it starts, so this only has an effect during a load.
    ''' </summary>
    Public Sub DoCancel()
        WantsCancel = True
    End Sub
    Private Sub LoadFastCats()
        Cat0 = New List(Of String)
        Cat1 = New List(Of String)
        Cat2 = New List(Of String)
        Cat3 = New List(Of String)
        ' Each list holds one translation per code number, starting at 0, so Cat2(3) is the text
        ' for "c3" under Publicatie.
        For i As Long = 0 To 35 : Cat0.Add(sModule.TranslateCat(SpotCategories.Documentaires_films, "d" & CStr(i))) : Next
        For i As Long = 0 To 30 : Cat1.Add(sModule.TranslateCat(SpotCategories.Muziek, "d" & CStr(i))) : Next
        For i As Long = 0 To 15 : Cat2.Add(sModule.TranslateCat(SpotCategories.Publicatie, "c" & CStr(i))) : Next
        For i As Long = 0 To 30 : Cat3.Add(sModule.TranslateCat(SpotCategories.Applicaties, "b" & CStr(i))) : Next
    End Sub
    ''' <summary>
    ''' Scans sCats for the category's prefix letter and reads the next two characters as a number
    ''' with Val; the first code with a non-empty translation is returned. For example, "d02|d23|"
    ''' under Documentaires_films gives Cat0(2). Other categories use "d" but have no list, so they
    ''' return Nothing.
    ''' </summary>
    Public Function TranslateInfo(ByVal hCat As Integer, ByVal sCats As String) As String
        Dim c As Char
        Dim bID As Integer = 0
        Dim sLast As Integer = -1
        Dim out As String = ""

        Try
            Select Case hCat
                Case SpotCategories.Documentaires_films : c = "d"
                Case SpotCategories.Muziek : c = "d"
                Case SpotCategories.Publicatie : c = "c"
                Case SpotCategories.Applicaties : c = "b"
                Case Else : c = "d"
            End Select
            Do
                sLast = sCats.IndexOf(c, sLast + 1)
                If sLast = -1 Then Exit Do
                ' When a prefix letter is too close to the end, Substring throws, the Catch
                ' swallows it, and the function returns Nothing.
                bID = Val(sCats.Substring(sLast + 1, 2))
                Select Case hCat
                    Case SpotCategories.Documentaires_films : If bID < Cat0.Count Then out = Cat0(bID)
                    Case SpotCategories.Muziek : If bID < Cat1.Count Then out = Cat1(bID)
                    Case SpotCategories.Publicatie : If bID < Cat2.Count Then out = Cat2(bID)
                    Case SpotCategories.Applicaties : If bID < Cat3.Count Then out = Cat3(bID)
                End Select
                If out.Length > 0 Then Return out
                out = ""
            Loop
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class

''' <summary>
''' Passes seek, overlap and stop byte offsets to LoadDatabase; SeekPos is updated there to the
''' position where reading actually began.
''' </summary>
Class cLoadInfo
    Public SeekPos As Long
    Public UpdatePos As Long
    Public StopPos As Long
    Public sFilename As String
End Class
