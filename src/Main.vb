' Main loads the settings, clamps them, takes the first command-line argument as the program to
' start and watch, then shows Form2 modally until it closes. SaveData writes the same six
' tab-separated fields that LoadData reads, inverting every byte with XOR 0xFF both ways, so each
' undoes the other. SendMail sends through the configured SMTP host and shows any error instead of
' throwing.
Imports System.IO
Imports System.Net.Mail

Module Main
    Public Const Ver As String = "1.0.0"
    Public Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-2022-JP")
    Public SetDir As String = Application.StartupPath

    Public PrName As String
    Public SpServer As String
    Public FromAdress As String
    Public ToAdress As String
    Public CpuLimit As Integer
    Public IdleSeconds As Integer
    Public IdleAction As Integer
    Public NowP As String


    <STAThread()> _
    Sub Main(ByVal cmd() As String)
        LoadData()
        ' Without Set.dat the integers stay 0, so the clamps give CpuLimit 1, IdleSeconds 3 and
        ' IdleAction 0.
        If CpuLimit < 1 Then CpuLimit = 1
        If IdleSeconds < 3 Then IdleSeconds = 3
        If IdleAction <> 0 And IdleAction <> 1 Then IdleAction = 0
        ' With no argument PrName stays Nothing, which Form2's empty-name check treats as watching
        ' total CPU.
        If cmd.Length <> 0 Then PrName = cmd(0)
        Dim Fm As New Form2

        Fm.ShowDialog()
    End Sub

    Public Sub LoadData()
        Try
            Dim FilePath As String = Path.Combine(SetDir, "Set.dat")
            If File.Exists(FilePath) Then
                'ファイルを開く
                Dim fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                'ファイルを読み込むバイト型配列を作成
                Dim bs As Byte() = New Byte(fs.Length - 1) {}
                'ファイルの内容をすべて読み込む
                fs.Read(bs, 0, bs.Length)
                fs.Close()
                For i As Integer = 0 To bs.Length - 1
                    bs(i) = bs(i) Xor &HFF
                Next
                ' The inverted bytes are decoded with the ISO-2022-JP encoding SaveData used, then
                ' split on tabs in SaveData's field order.
                Dim ts As New String(Enc.GetChars(bs))
                Dim lineArray As String() = ts.Split(vbTab)
                SpServer = lineArray(0)
                FromAdress = lineArray(1)
                ToAdress = lineArray(2)
                ' Val turns "30" into 30 and non-numeric text into 0, which Main's clamps then
                ' raise.
                CpuLimit = Val(lineArray(3))
                IdleSeconds = Val(lineArray(4))
                ' With fewer than six fields an exception is swallowed by the Catch, keeping
                ' fields already assigned.
                IdleAction = Val(lineArray(5))
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub SaveData()
        Try
            If Not Directory.Exists(SetDir) Then Directory.CreateDirectory(SetDir)
            Dim FilePath As String = Path.Combine(SetDir, "Set.dat")
            Dim fs As New FileStream(FilePath, FileMode.Create, FileAccess.Write)

            Dim ts As String = SpServer & vbTab & FromAdress & vbTab & ToAdress & vbTab &
            CpuLimit.ToString & vbTab & IdleSeconds.ToString & vbTab & IdleAction.ToString
            Dim bs As Byte() = Enc.GetBytes(ts)
            For i As Integer = 0 To bs.Length - 1
                bs(i) = bs(i) Xor &HFF
            Next
            fs.Write(bs, 0, bs.Length)
            fs.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CoreZero")
        End Try
    End Sub

    Public Sub SendMail(ByVal Data As String)
        Try
            Dim Smt As New SmtpClient

            Smt.Host = SpServer
            Smt.Send(FromAdress, ToAdress, "CoreZero", Data)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CoreZero")
        End Try

    End Sub
End Module
