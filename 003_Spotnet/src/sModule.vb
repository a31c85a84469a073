''' <summary>
''' Category lookup tables and small text helpers used by the spot loader and its tests. CatLetters,
''' CatNames and CatShort are all indexed by a SpotCategories value, so their row order must stay in
''' step with the enum's numbers. Both translate functions answer an empty string for any code or
''' index they cannot place.
''' </summary>
Module sModule
    ''' <summary>
    ''' The start of the seconds that a spot's file id counts.
    ''' </summary>
    Public ReadOnly EPOCH As New Date(1970, 1, 1)

    ' Genre names a category, indexed by the number of a sub-category code: "d5" is the sixth of its table.
    Private ReadOnly CatNames()() As String = {
        Split("Actie|Avontuur|Animatie|Cabaret|Komedie|Misdaad|Documentaire|Drama|Familie|Fantasie|Filmhuis|Televisie|Horror|Muziek|Musical|Mysterie|Romantiek|Science fiction|Sport|Korte film|Thriller|Oorlog|Western|Erotiek hetero|Erotiek homo|Erotiek lesbisch|Erotiek bi|Overig|Anime|Cover|Strip|Studie|Zakelijk|Economie|Computer|Hobby", "|"),
        Split("Blues|Compilatie|Cabaret|Dance|Diversen|Hardcore|Wereld|Jazz|Jeugd|Klassiek|Kleinkunst|Nederlandstalig|New age|Pop|R&B|Hiphop|Reggae|Religieus|Rock|Soundtrack|Overig|Hardstyle|Aziatisch|Disco|Oldies|Metal|Country|Dubstep|Nederhop|DnB|Electro", "|"),
        Split("Roman|Strip|Tijdschrift|Krant|Studieboek|Kookboek|Reisgids|Kinderboek|Biografie|Thriller|Fantasy|Science fiction|Geschiedenis|Hobby|Computer|Overig", "|"),
        Split("Audio|Video|Grafisch|Kantoor|Internet|Beveiliging|Systeem|Ontwikkeling|Spellen|Educatie|Navigatie|Communicatie|Database|Financieel|Fotografie|Muziek|Opslag|Netwerk|Virtualisatie|Emulator|Stuurprogramma|Hulpmiddel|Tekst|Wetenschap|Medisch|Ontwerp|Besturingssysteem|Mobiel|Server|Back-up|Overig", "|")}
    ' The letter of each category's codes, in the order of SpotCategories.
    Private Const CatLetters As String = "ddcb"
    ' The formats a category, indexed by a spot's subcategory.
    Private ReadOnly CatShort()() As String = {
        Split("DivX|WMV|MPG|DVD5|HD|ePub|Blu-ray|x264|DVD9", "|"),
        Split("MP3|WMA|WAV|OGG|EAC|DTS|AAC|APE|FLAC", "|"),
        Split("PDF|ePub|Mobi|CBR", "|"),
        Split("Windows|Mac|Linux|iOS|Android", "|")}

    ''' <summary>
    ''' The first ten columns follow the order of the ten tab-separated fields that the tests write
    ''' per line. Overlap through Genre hold values that the tests expect to be derived per row,
    ''' such as Genre and CatShort.
    ''' </summary>
    Public Function CreateDB() As DataTable
        Dim out As New DataTable
        out.Columns.Add("Size", GetType(Integer))
        out.Columns.Add("FileID", GetType(Integer))
        out.Columns.Add("RecordType", GetType(Integer))
        out.Columns.Add("Category", GetType(Integer))
        out.Columns.Add("SubCategory", GetType(Integer))
        out.Columns.Add("Field5", GetType(String))
        out.Columns.Add("Field6", GetType(String))
        out.Columns.Add("SubCats", GetType(String))
        out.Columns.Add("Field8", GetType(String))
        out.Columns.Add("Title", GetType(String))
        out.Columns.Add("Overlap", GetType(Integer))
        out.Columns.Add("Date", GetType(Date))
        out.Columns.Add("CatShort", GetType(String))
        out.Columns.Add("Adult", GetType(Integer))
        out.Columns.Add("Field5Stripped", GetType(String))
        out.Columns.Add("Genre", GetType(String))
        Return out
    End Function

    ''' <summary>
    ''' FileInfo.Length throws when the file does not exist, so a missing file raises an error here
    ''' instead of giving zero.
    ''' </summary>
    Public Function GetFileSize(ByVal sFile As String) As Long
        Return New IO.FileInfo(sFile).Length
    End Function

    Public Function TranslateCat(ByVal category As SpotCategories, ByVal sCode As String) As String
        Dim i As Integer
        ' The code must be the category's letter followed by digits. For Documentaires_films,
        ' whose letter is d, "d5" parses to 5 and gives CatNames(0)(5), "Misdaad"; "d5|" fails
        ' TryParse and gives "". The category must be 0 to 3, because CatLetters has four
        ' characters.
        If sCode.Length < 2 OrElse sCode(0) <> CatLetters(category) OrElse Not Integer.TryParse(sCode.Substring(1), i) Then Return ""
        ' TryParse accepts a sign, so "d-1" parses to -1; the lower bound is needed as well as the
        ' upper one.
        If i < 0 OrElse i >= CatNames(category).Length Then Return ""
        Return CatNames(category)(i)
    End Function

    ''' <summary>
    ''' Takes plain integers, not SpotCategories. Category 0 with subcategory 1 gives "WMV", and
    ''' category 1 with subcategory 0 gives "MP3".
    ''' </summary>
    Public Function TranslateCatShort(ByVal category As Integer, ByVal subcategory As Integer) As String
        If category < 0 OrElse category >= CatShort.Length Then Return ""
        If subcategory < 0 OrElse subcategory >= CatShort(category).Length Then Return ""
        Return CatShort(category)(subcategory)
    End Function

    ''' <summary>
    ''' The text without the characters that are not letters or digits; spaces stay unless bSpaces is True.
    ''' </summary>
    Public Function StripChar(ByVal sText As String, ByVal bSpaces As Boolean) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In sText
            If Char.IsLetterOrDigit(c) OrElse (c = " "c AndAlso Not bSpaces) Then sb.Append(c)
        Next
        Return sb.ToString
    End Function
End Module

''' <summary>
''' These values are the row indexes into CatLetters, CatNames and CatShort, so renumbering a member
''' changes every lookup for it.
''' </summary>
Enum SpotCategories
    Documentaires_films = 0
    Muziek = 1
    Publicatie = 2
    Applicaties = 3
End Enum
