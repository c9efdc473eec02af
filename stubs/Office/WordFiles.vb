' Stand-in for Word's file reading and writing (Documents.Open, Document.Save / SaveAs2). A .docx
' is a minimal WordprocessingML package holding the text of the paragraphs (with tracked
' insertions and deletions); filtered HTML is written as Word writes it, in Shift_JIS, a <p> a
' paragraph; any other file is UTF-8 text, a paragraph a line. On opening, the format is told by
' the file's content, as Word does.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Microsoft.Office.Interop.Word

    Friend Module WordFiles
        Private Const W As String = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        Friend Const FormatDocx As Integer = WdSaveFormat.wdFormatDocumentDefault
        Friend Const FormatHtml As Integer = WdSaveFormat.wdFormatFilteredHTML
        Friend Const FormatText As Integer = WdSaveFormat.wdFormatText

        ''' <summary>A Windows-style path (backslashes) made usable on this system.</summary>
        Friend Function Native(path As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then path = path.Replace("\"c, "/"c)
            Return path
        End Function

        Friend Function FullPath(path As String, app As Application) As String
            path = Native(path)
            If Not IO.Path.IsPathRooted(path) Then
                path = IO.Path.Combine(If(app.CurrentFolder, Environment.CurrentDirectory), path)
            End If
            Return IO.Path.GetFullPath(path)
        End Function

        ''' <summary>The format to write: the one given, else the one the extension stands for.</summary>
        Friend Function FormatOf(path As String, fmt As Integer) As Integer
            Select Case fmt
                ' wdFormatHTML is written as filtered HTML here as well, while Word writes full
                ' HTML with its own Office markup for that format.
                Case WdSaveFormat.wdFormatFilteredHTML, WdSaveFormat.wdFormatHTML
                    Return FormatHtml
                ' wdFormatUnicodeText is written the same way as wdFormatText, as UTF-8 without a
                ' byte order mark, while Word writes Unicode text as UTF-16 little-endian.
                Case WdSaveFormat.wdFormatText, WdSaveFormat.wdFormatUnicodeText
                    Return FormatText
                ' wdFormatDocument is written here as a WordprocessingML zip package, while Word
                ' writes its binary .doc format for that value.
                Case WdSaveFormat.wdFormatDocument, WdSaveFormat.wdFormatDocumentDefault, WdSaveFormat.wdFormatXMLDocument
                    Return FormatDocx
            End Select
            Select Case IO.Path.GetExtension(path).ToLowerInvariant()
                Case ".docx", ".docm", ".doc", ".dotx", ".dot"
                    Return FormatDocx
                Case ".htm", ".html"
                    Return FormatHtml
                Case Else
                    Return FormatText
            End Select
        End Function

        ' ---- reading ----

        Friend Sub Read(doc As Document, path As String)
            Dim bytes = File.ReadAllBytes(path)
            Dim paras As List(Of List(Of KeyValuePair(Of String, Integer)))
            If bytes.Length >= 2 AndAlso bytes(0) = AscW("P"c) AndAlso bytes(1) = AscW("K"c) Then
                paras = ReadDocx(bytes, doc)
                doc.FileFormat = FormatDocx
            ElseIf LooksLikeHtml(bytes) Then
                paras = ReadHtml(bytes)
                doc.FileFormat = FormatHtml
            Else
                paras = ReadText(bytes)
                doc.FileFormat = FormatText
            End If
            SyncLock doc.Lock
                Dim st = doc.Main
                doc.NoLog = True
                st.RawRemove(0, st.Length)
                Dim sb As New StringBuilder()
                Dim fl As New List(Of CharFmt)
                For Each p In paras
                    For Each run In p
                        Dim f = CharFmt.Plain
                        f.Rev = run.Value
                        ' A tracked run read from a file gets the current user name as its author,
                        ' while Word keeps the author stored in each w:ins or w:del element.
                        If f.Rev <> 0 Then f.RevAuthor = doc.App.UserName
                        sb.Append(run.Key)
                        For i = 1 To run.Key.Length
                            fl.Add(f)
                        Next
                    Next
                    sb.Append(vbCr)
                    fl.Add(CharFmt.Plain)
                Next
                If sb.Length = 0 Then
                    sb.Append(vbCr)
                    fl.Add(CharFmt.Plain)
                End If
                st.RawInsert(0, sb.ToString(), fl)
                doc.NoLog = False
            End SyncLock
        End Sub

        Private Function LooksLikeHtml(bytes As Byte()) As Boolean
            Dim head = Encoding.ASCII.GetString(bytes, 0, Math.Min(bytes.Length, 1024)).ToLowerInvariant()
            Return head.Contains("<html") OrElse head.Contains("<!doctype html")
        End Function

        Private Function Plain(s As String) As List(Of KeyValuePair(Of String, Integer))
            Return New List(Of KeyValuePair(Of String, Integer)) From {New KeyValuePair(Of String, Integer)(s, 0)}
        End Function

        Private Function ReadText(bytes As Byte()) As List(Of List(Of KeyValuePair(Of String, Integer)))
            Dim text As String
            Using r As New StreamReader(New MemoryStream(bytes), New UTF8Encoding(False), True)
                text = r.ReadToEnd()
            End Using
            If text.EndsWith(vbCrLf) Then
                text = text.Substring(0, text.Length - 2)
            ElseIf text.EndsWith(vbLf) OrElse text.EndsWith(vbCr) Then
                text = text.Substring(0, text.Length - 1)
            End If
            Return Regex.Split(text, "\r\n|\n|\r").Select(Function(l) Plain(l)).ToList()
        End Function

        Private Function ReadHtml(bytes As Byte()) As List(Of List(Of KeyValuePair(Of String, Integer)))
            Dim head = Encoding.ASCII.GetString(bytes, 0, Math.Min(bytes.Length, 2048)).ToLowerInvariant()
            Dim enc As Encoding = If(head.Contains("shift_jis") OrElse head.Contains("shift-jis") OrElse head.Contains("x-sjis"), Encoding.GetEncoding(932), New UTF8Encoding(False))
            Dim html = enc.GetString(bytes)
            Dim res As New List(Of List(Of KeyValuePair(Of String, Integer)))
            ' Only text inside p elements becomes paragraphs: text outside them, such as in h1 to
            ' h6, li or a bare div, is dropped, while Word imports such text too.
            For Each m As Match In Regex.Matches(html, "<p\b[^>]*>(.*?)</p>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                Dim inner = m.Groups(1).Value
                inner = Regex.Replace(inner, ">[\r\n]+", ">")
                inner = Regex.Replace(inner, "[\r\n]+", " ")
                inner = Regex.Replace(inner, "<br\b[^>]*page-break-before[^>]*>", ChrW(12), RegexOptions.IgnoreCase)
                inner = Regex.Replace(inner, "<br\b[^>]*>", ChrW(11), RegexOptions.IgnoreCase)
                inner = Regex.Replace(inner, "<[^>]*>", "")
                inner = Net.WebUtility.HtmlDecode(inner)
                If inner = ChrW(160) Then inner = ""
                res.Add(Plain(inner))
            Next
            Return res
        End Function

        Private Function ReadDocx(bytes As Byte(), doc As Document) As List(Of List(Of KeyValuePair(Of String, Integer)))
            Dim res As New List(Of List(Of KeyValuePair(Of String, Integer)))
            Using zip As New ZipArchive(New MemoryStream(bytes), ZipArchiveMode.Read)
                Dim entry = zip.GetEntry("word/document.xml")
                ' A package without word/document.xml opens here as an empty document, and Read
                ' leaves a single paragraph mark; Word reports such a file as unreadable instead.
                If entry Is Nothing Then Return res
                Dim xd As New XmlDocument()
                Using s = entry.Open()
                    xd.Load(s)
                End Using
                Dim ns As New XmlNamespaceManager(xd.NameTable)
                ns.AddNamespace("w", W)
                ns.AddNamespace("wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing")
                doc.TableCount = xd.SelectNodes("/w:document/w:body/w:tbl", ns).Count
                doc.InlineShapeCount = xd.SelectNodes("//wp:inline", ns).Count
                doc.ShapeCount = xd.SelectNodes("//wp:anchor", ns).Count
                ' Paragraphs in table cells are read as ordinary paragraphs, so the text lacks the
                ' end-of-cell marks (Chr(13) & Chr(7)) that Word's Range.Text shows in tables; of
                ' the tables, only their top-level count survives, in TableCount.
                For Each p As XmlNode In xd.SelectNodes("//w:body//w:p", ns)
                    Dim runs As New List(Of KeyValuePair(Of String, Integer))
                    For Each n As XmlNode In p.SelectNodes(".//w:t|.//w:delText|.//w:tab|.//w:br|.//w:cr", ns)
                        Dim rev As Integer = 0
                        Dim a = n.ParentNode
                        While a IsNot Nothing AndAlso a IsNot p
                            If a.LocalName = "ins" Then rev = WdRevisionType.wdRevisionInsert
                            If a.LocalName = "del" Then rev = WdRevisionType.wdRevisionDelete
                            a = a.ParentNode
                        End While
                        Dim t As String
                        Select Case n.LocalName
                            Case "tab" : t = vbTab
                            Case "cr" : t = ChrW(11)
                            Case "br"
                                Dim ty = n.Attributes?.GetNamedItem("type", W)
                                t = If(ty IsNot Nothing AndAlso ty.Value = "page", ChrW(12), ChrW(11))
                            Case Else : t = n.InnerText
                        End Select
                        runs.Add(New KeyValuePair(Of String, Integer)(t, rev))
                    Next
                    res.Add(runs)
                Next
            End Using
            Return res
        End Function

        ' ---- writing ----

        Friend Sub Write(doc As Document, path As String, fmt As Integer)
            Dim dir = IO.Path.GetDirectoryName(path)
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Throw New System.Runtime.InteropServices.COMException("This is not a valid file name.", &H800A1066)
            Select Case fmt
                Case FormatDocx : WriteDocx(doc, path)
                Case FormatHtml : WriteHtml(doc, path)
                Case Else : WriteText(doc, path)
            End Select
        End Sub

        ''' <summary>The paragraphs of the main text as runs of (text, revision type).</summary>
        Private Function Paragraphs(doc As Document) As List(Of List(Of KeyValuePair(Of String, Integer)))
            Dim st = doc.Main
            Dim res As New List(Of List(Of KeyValuePair(Of String, Integer)))
            Dim cur As New List(Of KeyValuePair(Of String, Integer))
            Dim sb As New StringBuilder()
            Dim rev As Integer = 0
            For i = 0 To st.Length - 1
                Dim c = st.Text(i)
                Dim r = st.Fmt(i).Rev
                If c = vbCr(0) Then
                    If sb.Length > 0 Then cur.Add(New KeyValuePair(Of String, Integer)(sb.ToString(), rev))
                    sb.Clear()
                    res.Add(cur)
                    cur = New List(Of KeyValuePair(Of String, Integer))
                    Continue For
                End If
                If r <> rev AndAlso sb.Length > 0 Then
                    cur.Add(New KeyValuePair(Of String, Integer)(sb.ToString(), rev))
                    sb.Clear()
                End If
                rev = r
                sb.Append(c)
            Next
            If sb.Length > 0 Then
                cur.Add(New KeyValuePair(Of String, Integer)(sb.ToString(), rev))
                res.Add(cur)
            End If
            Return res
        End Function

        Private Sub WriteText(doc As Document, path As String)
            Dim lines = Paragraphs(doc).Select(Function(p) String.Concat(p.Where(Function(r) r.Value <> WdRevisionType.wdRevisionDelete).Select(Function(r) r.Key)).Replace(ChrW(11), vbCrLf))
            File.WriteAllText(path, String.Join(vbCrLf, lines) & vbCrLf, New UTF8Encoding(False))
        End Sub

        Private Sub WriteHtml(doc As Document, path As String)
            Dim enc = Encoding.GetEncoding(932)
            Dim sb As New StringBuilder()
            sb.Append("<html>" & vbCrLf & vbCrLf & "<head>" & vbCrLf)
            sb.Append("<meta http-equiv=Content-Type content=""text/html; charset=shift_jis"">" & vbCrLf)
            sb.Append("<meta name=Generator content=""Microsoft Word 15 (filtered)"">" & vbCrLf)
            sb.Append("<style>" & vbCrLf & "<!--" & vbCrLf & " p.MsoNormal" & vbCrLf & "	{margin:0mm;" & vbCrLf & "	text-align:justify;" & vbCrLf &
                      "	text-justify:inter-ideograph;" & vbCrLf & "	font-size:12.0pt;}" & vbCrLf & "-->" & vbCrLf & "</style>" & vbCrLf & vbCrLf & "</head>" & vbCrLf & vbCrLf)
            sb.Append("<body lang=JA style='text-justify-trim:punctuation'>" & vbCrLf & vbCrLf & "<div class=WordSection1>" & vbCrLf & vbCrLf)
            For Each p In Paragraphs(doc)
                Dim t = String.Concat(p.Where(Function(r) r.Value <> WdRevisionType.wdRevisionDelete).Select(Function(r) r.Key))
                Dim h As New StringBuilder()
                For Each c In t
                    Select Case c
                        Case "&"c : h.Append("&amp;")
                        Case "<"c : h.Append("&lt;")
                        Case ">"c : h.Append("&gt;")
                        Case """"c : h.Append("&quot;")
                        Case ChrW(11) : h.Append("<br>" & vbCrLf)
                        Case ChrW(12) : h.Append("<br clear=all style='page-break-before:always'>" & vbCrLf)
                        Case Else
                            Dim one As String = c
                            If enc.GetString(enc.GetBytes(one)) = one Then h.Append(c) Else h.Append("&#" & AscW(c) & ";")
                    End Select
                Next
                If h.Length = 0 Then h.Append("&nbsp;")
                sb.Append("<p class=MsoNormal>" & h.ToString() & "</p>" & vbCrLf & vbCrLf)
            Next
            sb.Append("</div>" & vbCrLf & vbCrLf & "</body>" & vbCrLf & vbCrLf & "</html>" & vbCrLf)
            File.WriteAllBytes(path, enc.GetBytes(sb.ToString()))
        End Sub

        Private Sub WriteDocx(doc As Document, path As String)
            Dim body As New StringBuilder()
            Dim n As Integer = 0
            For Each p In Paragraphs(doc)
                body.Append("<w:p>")
                For Each r In p
                    Dim runXml As New StringBuilder("<w:r>")
                    Dim del = r.Value = WdRevisionType.wdRevisionDelete
                    Dim chunk As New StringBuilder()
                    Dim flush = Sub()
                                    If chunk.Length > 0 Then
                                        runXml.Append(If(del, "<w:delText xml:space=""preserve"">", "<w:t xml:space=""preserve"">") & Security.SecurityElement.Escape(chunk.ToString()) & If(del, "</w:delText>", "</w:t>"))
                                        chunk.Clear()
                                    End If
                                End Sub
                    For Each c In r.Key
                        Select Case c
                            Case vbTab(0)
                                flush()
                                runXml.Append("<w:tab/>")
                            Case ChrW(11)
                                flush()
                                runXml.Append("<w:br/>")
                            Case ChrW(12)
                                flush()
                                runXml.Append("<w:br w:type=""page""/>")
                            Case Else
                                chunk.Append(c)
                        End Select
                    Next
                    flush()
                    runXml.Append("</w:r>")
                    If r.Value = WdRevisionType.wdRevisionInsert Then
                        n += 1
                        ' Each w:ins and w:del is written with the current user name and without a
                        ' w:date, while Word saves each revision's own author and date; the
                        ' RevAuthor set on reading is not used here.
                        body.Append("<w:ins w:id=""" & n & """ w:author=""" & Security.SecurityElement.Escape(doc.App.UserName) & """>" & runXml.ToString() & "</w:ins>")
                    ElseIf del Then
                        n += 1
                        body.Append("<w:del w:id=""" & n & """ w:author=""" & Security.SecurityElement.Escape(doc.App.UserName) & """>" & runXml.ToString() & "</w:del>")
                    Else
                        body.Append(runXml.ToString())
                    End If
                Next
                body.Append("</w:p>")
            Next
            ' Only the text, the tracked changes, the page size and the orientation reach the
            ' file; character and paragraph formatting, tables, shapes and headers are not
            ' written, unlike Word's SaveAs2.
            Dim documentXml = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" &
                "<w:document xmlns:w=""" & W & """><w:body>" & body.ToString() &
                "<w:sectPr><w:pgSz w:w=""" & CInt(doc.PageSetup.PageWidth * 20) & """ w:h=""" & CInt(doc.PageSetup.PageHeight * 20) & """" &
                If(doc.PageSetup.Orientation = WdOrientation.wdOrientLandscape, " w:orient=""landscape""", "") & "/></w:sectPr></w:body></w:document>"
            Dim contentTypes = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" &
                "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types"">" &
                "<Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/>" &
                "<Default Extension=""xml"" ContentType=""application/xml""/>" &
                "<Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/>" &
                "</Types>"
            Dim rels = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" &
                "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/>" &
                "</Relationships>"
            Dim ms As New MemoryStream()
            Using zip As New ZipArchive(ms, ZipArchiveMode.Create, True)
                For Each part In {New KeyValuePair(Of String, String)("[Content_Types].xml", contentTypes),
                                  New KeyValuePair(Of String, String)("_rels/.rels", rels),
                                  New KeyValuePair(Of String, String)("word/document.xml", documentXml)}
                    Dim e = zip.CreateEntry(part.Key)
                    Using w As New StreamWriter(e.Open(), New UTF8Encoding(False))
                        w.Write(part.Value)
                    End Using
                Next
            End Using
            File.WriteAllBytes(path, ms.ToArray())
        End Sub
    End Module

End Namespace
