' Stand-in for bglcomp.exe, the simulator SDK's scenery compiler, which can't be had here.
' It reads the FSData XML named by its argument and writes "<xml name>.bgl" beside it: the bytes
' of each ModelData's source file (relative to the XML's folder) as they are, and each
' SceneryObject's placement with the name of its LibraryObject. It prints a line with ERROR for
' what it can't compile, and writes no .bgl then. The .bgl layout is this stand-in's own:
'   "SBGL", Int32 model count, per model: name (32 ASCII bytes), Int32 length, the model bytes;
'   Int32 placement count, per placement: name (32 bytes), lat, lon, alt (metres), pitch, bank,
'   heading as Double.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Linq

Module BglComp

    Function Main(ByVal args() As String) As Integer
        Dim errors As New List(Of String)
        Dim models As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)
        Dim sXml As String = If(args.Length > 0, args(0).Replace("\"c, Path.DirectorySeparatorChar), "")
        Dim doc As XDocument

        ' Lines end as on Windows, where the real compiler runs.
        Console.Out.NewLine = vbCrLf
        Console.WriteLine("bglcomp stand-in: compiling " & sXml)
        Try
            doc = XDocument.Load(sXml)
        Catch ex As Exception
            Console.WriteLine("ERROR: cannot read """ & sXml & """: " & ex.Message)
            Return 1
        End Try
        Dim sFolder As String = Path.GetDirectoryName(Path.GetFullPath(sXml))

        For Each model As XElement In doc.Root.Elements("ModelData")
            Dim sName As String = CStr(model.Attribute("name"))
            Dim sSource As String = Path.Combine(sFolder, CStr(model.Attribute("sourceFile")).Replace("\"c, Path.DirectorySeparatorChar))
            If Not File.Exists(sSource) Then
                errors.Add("ERROR: ModelData """ & sName & """: source file """ & sSource & """ not found")
                Continue For
            End If
            Dim data() As Byte = File.ReadAllBytes(sSource)
            If data.Length < 12 OrElse Encoding.ASCII.GetString(data, 0, 4) <> "RIFF" OrElse Not Encoding.ASCII.GetString(data, 8, 4).StartsWith("MDL") Then
                errors.Add("ERROR: ModelData """ & sName & """: """ & sSource & """ is not a model file")
                Continue For
            End If
            models(sName) = data
        Next

        Dim placements As New List(Of Double())
        Dim names As New List(Of String)
        For Each obj As XElement In doc.Root.Elements("SceneryObject")
            For Each library As XElement In obj.Elements("LibraryObject")
                Dim sName As String = CStr(library.Attribute("name"))
                If Not models.ContainsKey(sName) Then
                    errors.Add("ERROR: LibraryObject """ & sName & """ names no ModelData")
                    Continue For
                End If
                names.Add(sName)
                placements.Add({Number(obj, "lat"), Number(obj, "lon"), Number(obj, "alt"), Number(obj, "pitch"), Number(obj, "bank"), Number(obj, "heading")})
            Next
        Next

        If errors.Count > 0 Then
            Console.WriteLine(String.Join(vbCrLf & vbCrLf, errors))
            Return 1
        End If

        Using bw As New BinaryWriter(File.Create(Path.ChangeExtension(Path.GetFullPath(sXml), ".bgl")))
            bw.Write(Encoding.ASCII.GetBytes("SBGL"))
            bw.Write(models.Count)
            For Each model As KeyValuePair(Of String, Byte()) In models
                bw.Write(Name32(model.Key))
                bw.Write(model.Value.Length)
                bw.Write(model.Value)
            Next
            bw.Write(placements.Count)
            For i As Integer = 0 To placements.Count - 1
                bw.Write(Name32(names(i)))
                For Each nValue As Double In placements(i)
                    bw.Write(nValue)
                Next
            Next
        End Using
        Console.WriteLine("Compiled " & models.Count & " model(s) and " & placements.Count & " placement(s).")
        Return 0
    End Function

    Private Function Name32(ByVal sName As String) As Byte()
        Dim name(31) As Byte
        Encoding.ASCII.GetBytes(sName.Substring(0, Math.Min(32, sName.Length))).CopyTo(name, 0)
        Return name
    End Function

    ' Values such as "12.5", "30M" or "100F" (feet are turned into metres).
    Private Function Number(ByVal obj As XElement, ByVal sAttribute As String) As Double
        Dim sValue As String = If(CStr(obj.Attribute(sAttribute)), "0").Trim()
        Dim nFactor As Double = 1
        If sValue.EndsWith("F", StringComparison.OrdinalIgnoreCase) Then nFactor = 1 / 3.28
        Dim nValue As Double
        Double.TryParse(sValue.TrimEnd("M"c, "m"c, "F"c, "f"c), NumberStyles.Float, CultureInfo.InvariantCulture, nValue)
        Return nValue * nFactor
    End Function

End Module
