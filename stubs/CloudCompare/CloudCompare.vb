' Stand-in for the CloudCompare command line (the Windows program) as 022_EditCloud's FrmCloudComp runs it:
'   CloudCompare -O -GLOBAL_SHIFT AUTO "<in.las>" [-O -GLOBAL_SHIFT AUTO "<mesh.obj>"] -C_EXPORT_FMT LAS -NO_TIMESTAMP <command>
' Debian's cloudcompare package (/usr/bin/CloudCompare, or the CLOUDCOMPARE_BIN variable) reads no LAS, stays open
' without -SILENT and lacks -NORMALS_TO_HSV, -RDP, -NOISE and the CSF plugin. So this program reads the LAS cloud,
' hands -SS, -SOR, -OCTREE_NORMALS and -C2M_DIST to that program through ASCII files (-SILENT), does the rest itself,
' and writes each resulting cloud as LAS 1.2 (point format 2) beside the input, under CloudCompare's names:
'   -SS SPATIAL d      <in>_SPATIAL_SUBSAMPLED.las       -SOR k n          <in>_SOR.las
'   -OCTREE_NORMALS r  <in>_OCTREE_NORMALS.las; -NORMALS_TO_HSV colours its points by their normal: hue = dip
'                      direction, saturation = dip / 90 degrees (a cloud saved under the input's own name is not
'                      written, so the input is never overwritten)
'   -C2M_DIST          <in>_C2M_DIST.las (distance as a LAS extra-bytes float) and, with -SF_CONVERT_TO_RGB,
'                      <in>_C2M_DIST_SF_CONVERT_TO_RGB.las
' and, done here:
'   -RDP d             <in>_RDP.las: a point within d of a point kept before it is dropped
'   -NOISE KNN k|RADIUS r REL|ABS e [RIP]   <in>_NOISE.las: a plane is fitted to each point's neighbours; points
'                      farther from it than e (ABS) or e times the neighbours' RMS (REL) are dropped, and with RIP
'                      points with fewer than 3 neighbours too
'   -CSF -SCENES FLAT|RELIEF|SLOPE -CLOTH_RESOLUTION c -CLASS_THRESHOLD t -EXPORT_GROUND   <in>_CSF_GROUND.las:
'                      a cloth of spacing c falls onto the upside-down cloud; points within t of it are ground
' Exit code 0, or 1 with a message.
Imports System.Globalization
Imports System.IO

''' <summary>
''' Imitates the CloudCompare command line. Run sets aside the options it does not act on and reads
''' the first LAS file named after -O with ReadLas. It then either filters the points itself or
''' passes them to HandOn, which runs the external program on a temporary ASCII copy and reads back
''' each ASCII cloud it saves. The local filters share the Grid class, a dictionary of cubic cells
''' used for radius and nearest-neighbour queries. Denoise takes each neighbourhood's plane from
''' SmallestEigen. Every result is saved through WriteLas, and Main turns any exception into exit
''' code 1.
''' </summary>
Module CloudCompare

    Class Pt
        Public X, Y, Z As Double
        Public R, G, B As Integer
        Public N As Double() ' normal, or Nothing
        Public Sf As Double = Double.NaN
    End Class

    ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Function Main(args As String()) As Integer
        Try
            Return Run(args)
        Catch ex As Exception
            Console.Error.WriteLine("CloudCompare stand-in: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Only one operation runs: -RDP is tested before -NOISE and -CSF, and any other command list
    ''' goes whole to the external program. CloudCompare instead runs each command in turn on the
    ''' result of the one before.
    ''' </summary>
    Function Run(args As String()) As Integer
        Dim files As New List(Of String), cmd As New List(Of String)
        Dim i = 0
        Do While i < args.Length
            Select Case args(i).ToUpperInvariant()
                Case "-O"
                    i += 1
                    ' -GLOBAL_SHIFT is always taken to carry the single value AUTO. CloudCompare
                    ' also accepts three shift numbers. Given "-O -GLOBAL_SHIFT 1 2 3 a.las", this
                    ' loop would record 2 as a file and pass 3 and a.las on as commands.
                    If i < args.Length AndAlso args(i).ToUpperInvariant() = "-GLOBAL_SHIFT" Then i += 2
                    files.Add(args(i))
                ' The format named after -C_EXPORT_FMT is skipped, and results are written as LAS
                ' whatever it says. CloudCompare saves in the named format.
                Case "-C_EXPORT_FMT" : i += 1
                Case "-NO_TIMESTAMP", "-SILENT"
                Case Else : cmd.Add(args(i))
            End Select
            i += 1
        Loop
        Dim las = files.FirstOrDefault(Function(f) f.EndsWith(".las", StringComparison.OrdinalIgnoreCase))
        If las Is Nothing Then Throw New ArgumentException("no LAS cloud opened (-O)")
        Dim cloud = ReadLas(las)
        Dim dir = Path.GetDirectoryName(Path.GetFullPath(las)), name = Path.GetFileNameWithoutExtension(las)
        Dim U = cmd.Select(Function(c) c.ToUpperInvariant()).ToList()
        Dim num = Function(k As Integer) Double.Parse(cmd(k), Inv)

        If U.Contains("-RDP") Then
            WriteLas(Path.Combine(dir, name & "_RDP.las"), RemoveDuplicates(cloud, num(U.IndexOf("-RDP") + 1)), False)
        ElseIf U.Contains("-NOISE") Then
            Dim k = U.IndexOf("-NOISE")
            WriteLas(Path.Combine(dir, name & "_NOISE.las"),
                     Denoise(cloud, U(k + 1) = "KNN", num(k + 2), U(k + 3) = "REL", num(k + 4), U.Count > k + 5 AndAlso U(k + 5) = "RIP"), False)
        ElseIf U.Contains("-CSF") Then
            Dim rigid = If(U.Contains("SLOPE"), 1, If(U.Contains("RELIEF"), 2, 3))
            WriteLas(Path.Combine(dir, name & "_CSF_GROUND.las"),
                     Ground(cloud, rigid, num(U.IndexOf("-CLOTH_RESOLUTION") + 1), num(U.IndexOf("-CLASS_THRESHOLD") + 1)), False)
        Else
            HandOn(cloud, files.Where(Function(f) f IsNot las).ToList(), cmd, U.Contains("-NORMALS_TO_HSV"), dir, name)
        End If
        Return 0
    End Function

    ''' <summary>Runs Debian's CloudCompare on an ASCII copy of the cloud and writes each cloud it saves as LAS.</summary>
    Sub HandOn(cloud As List(Of Pt), others As List(Of String), cmd As List(Of String), hsv As Boolean, dir As String, name As String)
        Dim tmp = Path.Combine(Path.GetTempPath(), "ccstand-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(tmp)
        Try
            Dim xyz = Path.Combine(tmp, name & ".xyz")
            File.WriteAllLines(xyz, {"//X Y Z R G B"}.Concat(cloud.Select(Function(p) String.Format(Inv, "{0:R} {1:R} {2:R} {3} {4} {5}", p.X, p.Y, p.Z, p.R, p.G, p.B))))
            Dim a As New List(Of String) From {"-SILENT", "-NO_TIMESTAMP", "-C_EXPORT_FMT", "ASC", "-ADD_HEADER", "-PREC", "6", "-O", "-GLOBAL_SHIFT", "AUTO", xyz}
            For Each f In others
                a.AddRange({"-O", "-GLOBAL_SHIFT", "AUTO", Path.GetFullPath(f)})
            Next
            a.AddRange(cmd.Where(Function(c) c.ToUpperInvariant() <> "-NORMALS_TO_HSV"))
            Dim exe = If(Environment.GetEnvironmentVariable("CLOUDCOMPARE_BIN"), "/usr/bin/CloudCompare")
            Dim psi As New ProcessStartInfo(exe, String.Join(" ", a.Select(Function(s) """" & s & """"))) With {.UseShellExecute = False}
            Using p = Process.Start(psi)
                p.WaitForExit()
            End Using
            Dim outs = Directory.GetFiles(tmp, "*.asc")
            If outs.Length = 0 Then Throw New InvalidOperationException(exe & " saved no cloud")
            For Each ascFile In outs.Where(Function(f) Path.GetFileNameWithoutExtension(f) <> name)
                Dim res = ReadAsc(ascFile)
                If hsv Then ColourByNormals(res)
                WriteLas(Path.Combine(dir, Path.GetFileNameWithoutExtension(ascFile) & ".las"), res, res.Any(Function(p) Not Double.IsNaN(p.Sf)))
            Next
        Finally
            Directory.Delete(tmp, True)
        End Try
    End Sub

    Function ReadAsc(file As String) As List(Of Pt)
        Dim lines = IO.File.ReadAllLines(file)
        Dim cols = lines(0).TrimStart("/"c).Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.ToUpperInvariant()).ToList()
        Dim res As New List(Of Pt)
        For Each l In lines.Skip(1).Where(Function(s) s.Trim() <> "")
            Dim v = l.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Double.Parse(s, Inv)).ToArray()
            Dim p As New Pt With {.X = v(0), .Y = v(1), .Z = v(2)}
            If cols.Contains("R") Then p.R = CInt(v(cols.IndexOf("R"))) : p.G = CInt(v(cols.IndexOf("G"))) : p.B = CInt(v(cols.IndexOf("B")))
            If cols.Contains("NX") Then p.N = {v(cols.IndexOf("NX")), v(cols.IndexOf("NY")), v(cols.IndexOf("NZ"))}
            Dim extra = Enumerable.Range(0, cols.Count).Where(Function(c) Not {"X", "Y", "Z", "R", "G", "B", "NX", "NY", "NZ"}.Contains(cols(c))).ToList()
            ' Only the first column beyond coordinates, colours and normals becomes the point's
            ' scalar field, and any further columns are dropped. CloudCompare keeps every scalar
            ' field of a cloud.
            If extra.Count > 0 Then p.Sf = v(extra(0))
            res.Add(p)
        Next
        Return res
    End Function

    Sub ColourByNormals(cloud As List(Of Pt))
        For Each p In cloud.Where(Function(q) q.N IsNot Nothing)
            Dim nz = Math.Abs(p.N(2)), s = If(p.N(2) < 0, -1, 1)
            Dim h = (Math.Atan2(s * p.N(0), s * p.N(1)) * 180 / Math.PI + 360) Mod 360
            Dim c = HsvToRgb(h, Math.Acos(Math.Min(1, nz)) / (Math.PI / 2), 1)
            p.R = c(0) : p.G = c(1) : p.B = c(2)
        Next
    End Sub

    Function HsvToRgb(h As Double, s As Double, v As Double) As Integer()
        Dim f = Function(n As Double)
                    Dim k = (n + h / 60) Mod 6
                    Return CInt(Math.Round(255 * (v - v * s * Math.Max(0, Math.Min(k, Math.Min(4 - k, 1))))))
                End Function
        Return {f(5), f(3), f(1)}
    End Function

    ' ---------------- processing done here ----------------

    Function RemoveDuplicates(cloud As List(Of Pt), d As Double) As List(Of Pt)
        Dim grid As New Grid(d), kept As New List(Of Pt)
        For Each p In cloud
            If Not grid.Near(p, d).Any() Then kept.Add(p) : grid.Add(p)
        Next
        Return kept
    End Function

    Function Denoise(cloud As List(Of Pt), knn As Boolean, par As Double, rel As Boolean, e As Double, rip As Boolean) As List(Of Pt)
        Dim grid As New Grid(If(knn, Spacing(cloud), par))
        cloud.ForEach(AddressOf grid.Add)
        Dim kept As New List(Of Pt)
        For Each p In cloud
            Dim nb = If(knn, grid.Nearest(p, CInt(par)), grid.Near(p, par).ToList())
            If nb.Count < 3 Then
                If Not rip Then kept.Add(p)
                Continue For
            End If
            Dim c = {nb.Average(Function(q) q.X), nb.Average(Function(q) q.Y), nb.Average(Function(q) q.Z)}
            Dim cov(2, 2) As Double
            For Each q In nb
                Dim d = {q.X - c(0), q.Y - c(1), q.Z - c(2)}
                For r = 0 To 2 : For k = 0 To 2 : cov(r, k) += d(r) * d(k) / nb.Count : Next : Next
            Next
            Dim lambda As Double = 0, n = SmallestEigen(cov, lambda)
            Dim dist = Math.Abs((p.X - c(0)) * n(0) + (p.Y - c(1)) * n(1) + (p.Z - c(2)) * n(2))
            If dist <= If(rel, e * Math.Sqrt(Math.Max(lambda, 0)), e) Then kept.Add(p)
        Next
        Return kept
    End Function

    ''' <summary>Cloth simulation: a grid of particles falls onto the inverted cloud and stops where it touches it.</summary>
    Function Ground(cloud As List(Of Pt), rigid As Integer, res As Double, thr As Double) As List(Of Pt)
        Dim x0 = cloud.Min(Function(p) p.X) - res, y0 = cloud.Min(Function(p) p.Y) - res
        Dim nx = CInt(Math.Ceiling((cloud.Max(Function(p) p.X) + res - x0) / res)) + 1
        Dim ny = CInt(Math.Ceiling((cloud.Max(Function(p) p.Y) + res - y0) / res)) + 1
        Dim hit(nx - 1, ny - 1) As Double, h(nx - 1, ny - 1) As Double, fixd(nx - 1, ny - 1) As Boolean
        For i = 0 To nx - 1 : For j = 0 To ny - 1 : hit(i, j) = Double.NaN : Next : Next
        For Each p In cloud ' collision height: the highest inverted point (lowest point) nearest each particle
            Dim i = CInt(Math.Round((p.X - x0) / res)), j = CInt(Math.Round((p.Y - y0) / res))
            If Double.IsNaN(hit(i, j)) OrElse -p.Z > hit(i, j) Then hit(i, j) = -p.Z
        Next
        Dim empty = True
        Do While empty ' particles over no point take their neighbours' collision height
            empty = False
            Dim fill = CType(hit.Clone(), Double(,))
            For i = 0 To nx - 1
                For j = 0 To ny - 1
                    If Not Double.IsNaN(hit(i, j)) Then Continue For
                    Dim v = Neighbours(i, j, nx, ny).Select(Function(t) hit(t.Item1, t.Item2)).Where(Function(z) Not Double.IsNaN(z)).ToList()
                    If v.Count > 0 Then fill(i, j) = v.Average() Else empty = True
                Next
            Next
            hit = fill
        Loop
        Dim top = cloud.Max(Function(p) -p.Z) + res
        For i = 0 To nx - 1 : For j = 0 To ny - 1 : h(i, j) = top : Next : Next
        For it = 1 To 1000
            Dim moved = 0.0
            For i = 0 To nx - 1 ' gravity
                For j = 0 To ny - 1
                    If fixd(i, j) Then Continue For
                    h(i, j) -= res * 0.2 : moved = Math.Max(moved, res * 0.2)
                    If h(i, j) <= hit(i, j) Then h(i, j) = hit(i, j) : fixd(i, j) = True
                Next
            Next
            For r = 1 To rigid ' internal springs pull neighbours together; a stopped particle does not move
                For i = 0 To nx - 1
                    For j = 0 To ny - 1
                        For Each t In {Tuple.Create(i + 1, j), Tuple.Create(i, j + 1)}
                            If t.Item1 >= nx OrElse t.Item2 >= ny Then Continue For
                            Dim a = fixd(i, j), b = fixd(t.Item1, t.Item2), d = h(t.Item1, t.Item2) - h(i, j)
                            If a AndAlso b Then Continue For
                            If Not a AndAlso Not b Then
                                h(i, j) += d / 4 : h(t.Item1, t.Item2) -= d / 4
                            ElseIf a Then
                                h(t.Item1, t.Item2) -= d / 2
                            Else
                                h(i, j) += d / 2
                            End If
                        Next
                    Next
                Next
            Next
            If moved = 0 Then Exit For
        Next
        Return cloud.Where(Function(p)
                               Dim fx = (p.X - x0) / res, fy = (p.Y - y0) / res
                               Dim i = Math.Min(CInt(Math.Floor(fx)), nx - 2), j = Math.Min(CInt(Math.Floor(fy)), ny - 2)
                               Dim u = fx - i, v = fy - j
                               Dim c = h(i, j) * (1 - u) * (1 - v) + h(i + 1, j) * u * (1 - v) + h(i, j + 1) * (1 - u) * v + h(i + 1, j + 1) * u * v
                               Return Math.Abs(-p.Z - c) <= thr
                           End Function).ToList()
    End Function

    Function Neighbours(i As Integer, j As Integer, nx As Integer, ny As Integer) As IEnumerable(Of Tuple(Of Integer, Integer))
        Return {Tuple.Create(i - 1, j), Tuple.Create(i + 1, j), Tuple.Create(i, j - 1), Tuple.Create(i, j + 1)}.
            Where(Function(t) t.Item1 >= 0 AndAlso t.Item1 < nx AndAlso t.Item2 >= 0 AndAlso t.Item2 < ny)
    End Function

    ''' <summary>Jacobi rotations on a symmetric 3x3 matrix; returns the eigenvector of the smallest eigenvalue.</summary>
    Function SmallestEigen(a As Double(,), ByRef lambda As Double) As Double()
        Dim v(,) As Double = {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
        For sweep = 1 To 50
            For p = 0 To 1
                For q = p + 1 To 2
                    If Math.Abs(a(p, q)) < 1.0E-15 Then Continue For
                    Dim th = 0.5 * Math.Atan2(2 * a(p, q), a(q, q) - a(p, p)), c = Math.Cos(th), s = Math.Sin(th)
                    For k = 0 To 2
                        Dim akp = a(k, p), akq = a(k, q)
                        a(k, p) = c * akp - s * akq : a(k, q) = s * akp + c * akq
                    Next
                    For k = 0 To 2
                        Dim apk = a(p, k), aqk = a(q, k)
                        a(p, k) = c * apk - s * aqk : a(q, k) = s * apk + c * aqk
                    Next
                    For k = 0 To 2
                        Dim vkp = v(k, p), vkq = v(k, q)
                        v(k, p) = c * vkp - s * vkq : v(k, q) = s * vkp + c * vkq
                    Next
                Next
            Next
        Next
        Dim m = Enumerable.Range(0, 3).OrderBy(Function(k) a(k, k)).First()
        lambda = a(m, m)
        Return {v(0, m), v(1, m), v(2, m)}
    End Function

    Function Spacing(cloud As List(Of Pt)) As Double
        Dim dx = cloud.Max(Function(p) p.X) - cloud.Min(Function(p) p.X), dy = cloud.Max(Function(p) p.Y) - cloud.Min(Function(p) p.Y)
        Return Math.Max(Math.Sqrt(Math.Max(dx * dy, 1.0E-12) / cloud.Count), 1.0E-6)
    End Function

    Class Grid
        ReadOnly cell As Double
        ReadOnly cells As New Dictionary(Of Tuple(Of Long, Long, Long), List(Of Pt))
        Sub New(size As Double)
            cell = size
        End Sub
        Function Key(x As Double, y As Double, z As Double) As Tuple(Of Long, Long, Long)
            Return Tuple.Create(CLng(Math.Floor(x / cell)), CLng(Math.Floor(y / cell)), CLng(Math.Floor(z / cell)))
        End Function
        Sub Add(p As Pt)
            Dim k = Key(p.X, p.Y, p.Z)
            If Not cells.ContainsKey(k) Then cells(k) = New List(Of Pt)
            cells(k).Add(p)
        End Sub
        Function Within(p As Pt, rings As Integer) As IEnumerable(Of Pt)
            Dim k = Key(p.X, p.Y, p.Z), res As New List(Of Pt)
            For a = -rings To rings : For b = -rings To rings : For c = -rings To rings
                        Dim l As List(Of Pt) = Nothing
                        If cells.TryGetValue(Tuple.Create(k.Item1 + a, k.Item2 + b, k.Item3 + c), l) Then res.AddRange(l)
                    Next : Next : Next
            Return res
        End Function
        Function Near(p As Pt, r As Double) As IEnumerable(Of Pt)
            Return Within(p, CInt(Math.Ceiling(r / cell))).Where(Function(q) D2(p, q) <= r * r)
        End Function
        Function Nearest(p As Pt, k As Integer) As List(Of Pt)
            Dim rings = 1
            Do
                Dim c = Within(p, rings).ToList()
                ' points inside the ring radius are certainly the nearest ones
                Dim sure = c.Where(Function(q) D2(p, q) <= (rings * cell) ^ 2).OrderBy(Function(q) D2(p, q)).ToList()
                If sure.Count >= k OrElse c.Count = cells.Values.Sum(Function(l) l.Count) Then Return c.OrderBy(Function(q) D2(p, q)).Take(k).ToList()
                rings *= 2
            Loop
        End Function
    End Class

    Function D2(p As Pt, q As Pt) As Double
        Return (p.X - q.X) ^ 2 + (p.Y - q.Y) ^ 2 + (p.Z - q.Z) ^ 2
    End Function

    ' ---------------- LAS ----------------

    Function ReadLas(file As String) As List(Of Pt)
        Dim d = IO.File.ReadAllBytes(file)
        If d.Length < 227 OrElse Text.Encoding.ASCII.GetString(d, 0, 4) <> "LASF" Then Throw New InvalidDataException(file & " is not a LAS file")
        Dim start = BitConverter.ToUInt32(d, 96), fmt = d(104) And &H3F, len = BitConverter.ToUInt16(d, 105)
        Dim n = CLng(BitConverter.ToUInt32(d, 107))
        If n = 0 AndAlso d(25) >= 4 Then n = BitConverter.ToInt64(d, 247)
        Dim sc = {BitConverter.ToDouble(d, 131), BitConverter.ToDouble(d, 139), BitConverter.ToDouble(d, 147)}
        Dim off = {BitConverter.ToDouble(d, 155), BitConverter.ToDouble(d, 163), BitConverter.ToDouble(d, 171)}
        Dim rgb = If(fmt = 2, 20, If(fmt = 3 OrElse fmt = 5, 28, If(fmt = 7 OrElse fmt = 8 OrElse fmt = 10, 30, -1)))
        Dim res As New List(Of Pt)
        For i = 0L To n - 1
            Dim o = CInt(start + i * len)
            Dim p As New Pt With {.X = BitConverter.ToInt32(d, o) * sc(0) + off(0), .Y = BitConverter.ToInt32(d, o + 4) * sc(1) + off(1), .Z = BitConverter.ToInt32(d, o + 8) * sc(2) + off(2)}
            If rgb >= 0 Then p.R = BitConverter.ToUInt16(d, o + rgb) : p.G = BitConverter.ToUInt16(d, o + rgb + 2) : p.B = BitConverter.ToUInt16(d, o + rgb + 4)
            res.Add(p)
        Next
        If res.Any(Function(p) p.R > 255 OrElse p.G > 255 OrElse p.B > 255) Then
            For Each p In res
                p.R >>= 8 : p.G >>= 8 : p.B >>= 8
            Next
        End If
        Return res
    End Function

    ''' <summary>LAS 1.2, point format 2, scale 0.001; with sf, one float per point described in an extra-bytes record.</summary>
    Sub WriteLas(file As String, cloud As List(Of Pt), sf As Boolean)
        Dim mn = {0.0, 0.0, 0.0}, mx = {0.0, 0.0, 0.0}
        If cloud.Count > 0 Then
            mn = {cloud.Min(Function(p) p.X), cloud.Min(Function(p) p.Y), cloud.Min(Function(p) p.Z)}
            mx = {cloud.Max(Function(p) p.X), cloud.Max(Function(p) p.Y), cloud.Max(Function(p) p.Z)}
        End If
        Dim off = mn.Select(Function(v) Math.Floor(v)).ToArray()
        Dim vlr = If(sf, 54 + 192, 0), rec = If(sf, 30, 26)
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(Text.Encoding.ASCII.GetBytes("LASF")) : w.Write(New Byte(19) {}) : w.Write(CByte(1)) : w.Write(CByte(2))
            w.Write(Pad("CloudCompare stand-in", 32)) : w.Write(Pad("CloudCompare stand-in", 32))
            w.Write(CUShort(Now.DayOfYear)) : w.Write(CUShort(Now.Year)) : w.Write(CUShort(227)) : w.Write(CUInt(227 + vlr))
            w.Write(CUInt(If(sf, 1, 0))) : w.Write(CByte(2)) : w.Write(CUShort(rec)) : w.Write(CUInt(cloud.Count))
            w.Write(CUInt(cloud.Count)) : w.Write(New Byte(15) {})
            For k = 0 To 2 : w.Write(0.001) : Next
            For k = 0 To 2 : w.Write(off(k)) : Next
            For k = 0 To 2 : w.Write(mx(k)) : w.Write(mn(k)) : Next
            If sf Then
                w.Write(CUShort(0)) : w.Write(Pad("LASF_Spec", 16)) : w.Write(CUShort(4)) : w.Write(CUShort(192)) : w.Write(Pad("", 32))
                w.Write(New Byte(1) {}) : w.Write(CByte(9)) : w.Write(CByte(0)) : w.Write(Pad("C2M_signed_distances", 32))
                w.Write(New Byte(123) {}) : w.Write(Pad("", 32))
            End If
            For Each p In cloud
                w.Write(CInt(Math.Round((p.X - off(0)) / 0.001))) : w.Write(CInt(Math.Round((p.Y - off(1)) / 0.001))) : w.Write(CInt(Math.Round((p.Z - off(2)) / 0.001)))
                ' Intensity, classification and the other per-point LAS fields of the input are
                ' not carried over: every point gets the same fixed values here. CloudCompare
                ' exports the LAS fields it loaded.
                w.Write(CUShort(0)) : w.Write(CByte(9)) : w.Write(CByte(0)) : w.Write(CSByte(0)) : w.Write(CByte(0)) : w.Write(CUShort(0))
                w.Write(CUShort(p.R * 257)) : w.Write(CUShort(p.G * 257)) : w.Write(CUShort(p.B * 257))
                If sf Then w.Write(CSng(p.Sf))
            Next
        End Using
    End Sub

    Function Pad(s As String, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Text.Encoding.ASCII.GetBytes(s, 0, Math.Min(s.Length, n), b, 0)
        Return b
    End Function

End Module
