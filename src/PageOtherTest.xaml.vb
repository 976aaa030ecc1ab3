' Backs a tools page that shows random Minecraft trivia, rolls a random daily-luck value, trims
' the working sets of running processes, deletes aged log and cache files, and downloads a file on
' request. Button handlers on the page call shared routines that other code can also call
' directly. Cleanup and download run through RunInNewThread, so file scanning and network transfer
' happen off the page thread. Results are reported through Hint, MyMsgBox and Logger rather than
' return values, and the trivia picker remembers its last index between calls so that two picks in
' a row differ.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports MeloongCore

Public Class PageOtherTest
    Inherits MyPageRight

    ''' <summary>
    ''' Pool that GetRandomCave draws from; its length sets the random range, and a pool of one
    ''' entry turns off the repeat check.
    ''' </summary>
    Private Shared ReadOnly CavePool() As String = New String() {
        "你知道吗？Minecraft 的第一个名字叫 Cave Game。",
        "苦力怕其实是一个失败猪模型的产物！",
        "Minecraft 的太阳其实是个 8x8 的方块贴图。",
        "用命名牌把羊命名为 jeb_ 会让它的毛变色！",
        "在满月时，史莱姆会在沼泽大量生成。",
        "拿着花给蜜蜂喂食可以让它们繁殖。",
        "Minecraft 的末影龙是 Notch 的妻子画的。",
        "如果掉进虚空，你会一直掉到 y=-64 然后死掉。",
        "用剪刀剪蘑菇牛会把它变成普通牛。",
        "喂狼腐肉不会让它中毒——但是你吃了会。",
        "在闪电击中村民时会变成女巫！",
        "红石粉在放置在地面上时其实是 2D 的。",
        "只要你跑得够快，箭就追不上你——除非它是骷髅的。",
        "Minecraft 的唱片 C418 - cat 是第一张加入的唱片。",
        "钓鱼竿除了钓鱼还能拉动物和怪物！",
        "潜影贝的子弹可以被打回去造成伤害。",
        "用精准采集的工具挖蜂巢可以保住蜜蜂的家。",
        "狐狸会叼走你掉在地上的物品！",
        "下落的铁砧可以用来压死敌人——如果你够准的话。",
        "溺尸偶尔会掉落三叉戟，概率只有 8.5%。",
        "用打火石右键苦力怕可以强制引爆。",
        "在 1.16 之前，下界合金装备掉进熔岩会烧掉！",
        "信标的颜色可以通过染色玻璃改变。",
        "盾牌可以挡下苦力怕的爆炸伤害！",
        "用玻璃瓶对着龙息可以收集龙息来做滞留药水。",
        "猪灵喜欢金锭，用它可以跟它们以物易物。",
        "潜声传感器可以被羊毛隔音。",
        "合成蛋糕之后会获得成就 'the Lie'——因为蛋糕是个谎言。"
    }

    ''' <summary>
    ''' Drawn from uniformly by GetRandomHint, with no check against repeating the previous pick.
    ''' </summary>
    Private Shared ReadOnly HintPool() As String = New String() {
        "正在计算渲染区块……",
        "正在给苦力怕投喂 TNT……",
        "正在与 Mojang 服务器握手……",
        "正在驯服野生的 Minecraft……",
        "正在加载像素宇宙……",
        "正在生成无限世界……",
        "正在唤醒末影龙……",
        "正在检查 Mod 兼容性……",
        "正在合成启动器……",
        "正在与村民交易……",
        "正在烧炼经验值……",
        "正在附魔启动器……",
        "正在搭建下界传送门……",
        "正在撸树……",
        "正在挖矿……",
        "正在酿造跳跃药水……",
        "正在骑猪……",
        "正在钓河豚……",
        "正在射凋零骷髅……",
        "正在收集末影珍珠……",
        "正在孵化末影螨……",
        "正在喂养羊驼……",
        "正在找钻石……提示：在 y=-59 层概率最高！",
        "正在给装备打上耐久 III……",
        "正在躲避循声守卫……"
    }

    ''' <summary>
    ''' 今日人品结果
    ''' </summary>
    Private Shared ReadOnly JrrpMessages() As String = New String() {
        "今日人品：%VALUE% —— 大吉大利，今天吃鸡！",
        "今日人品：%VALUE% —— 欧皇附体，十连必出金！",
        "今日人品：%VALUE% —— 运气不错，适合开坑新地图！",
        "今日人品：%VALUE% —— 中规中矩，普通的一天。",
        "今日人品：%VALUE% —— 略有霉运，小心苦力怕！",
        "今日人品：%VALUE% —— 建议今天别下矿，危险！",
        "今日人品：%VALUE% —— 你可能需要洗把脸再玩游戏……"
    }

    ''' <summary>
    ''' Fills the label on load so trivia appears without a click; the null check skips the
    ''' assignment if the label does not exist yet.
    ''' </summary>
    Private Sub PageLoaded() Handles Me.Loaded
        If LabCave IsNot Nothing Then LabCave.Text = GetRandomCave()
    End Sub

    Private Sub BtnRefreshCave_Click() Handles BtnRefreshCave.Click
        If LabCave IsNot Nothing Then LabCave.Text = GetRandomCave()
    End Sub

    Private Sub BtnJrrp_Click() Handles BtnJrrp.Click
        Jrrp()
    End Sub

    Private Sub BtnMemoryOptimize_Click() Handles BtnMemoryOptimize.Click
        MemoryOptimize(True)
    End Sub

    Private Sub BtnRubbishClear_Click() Handles BtnRubbishClear.Click
        ' Runs on a separate thread because RubbishClear recursively walks several folders and
        ' deletes files.
        RunInNewThread(Sub() RubbishClear(), "Rubbish Clear")
    End Sub

    ''' <summary>
    ''' 清理不使用的系统内存
    ''' </summary>
    Public Shared Sub MemoryOptimize(ShowHint As Boolean)
        If ShowHint Then Hint("正在清理系统内存……", HintType.Blue)
        DoMemoryOptimize()
        If ShowHint Then Hint("内存优化完成！", HintType.Green)
    End Sub

    ''' <summary>
    ''' 执行内存优化
    ''' </summary>
    Public Shared Sub MemoryOptimizeInternal(ShowHint As Boolean)
        If ShowHint Then Hint("正在清理系统内存……", HintType.Blue)
        DoMemoryOptimize()
        If ShowHint Then Hint("内存优化完成！", HintType.Green)
    End Sub

    ''' <summary>
    ''' Asks the system to trim each running process's working set and sums how much the reported
    ''' working set shrank. Failures on single processes are swallowed so one inaccessible process
    ''' does not end the loop. The total can go negative if a process grows between the two
    ''' readings.
    ''' </summary>
    Private Shared Sub DoMemoryOptimize()
        Try
            Dim ReleasedBytes As Long = 0
            Dim OptimizedCount As Integer = 0

            For Each p As Process In Process.GetProcesses()
                Try
                    Dim before As Long = p.WorkingSet64
                    If SetWorkingSetSize(p) Then
                        ' Process caches WorkingSet64, so without Refresh the second read would
                        ' return the old value and the difference would be zero.
                        p.Refresh()
                        ReleasedBytes += (before - p.WorkingSet64)
                        OptimizedCount += 1
                    End If
                Catch
                End Try
            Next

            ' Collect, wait for finalizers, then collect again so objects released by finalizers
            ' are reclaimed in the second pass; this acts only on this program's own managed heap.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()

            If OptimizedCount > 0 Then
                Logger.Info($"内存优化完成，已优化 {OptimizedCount} 个进程，释放约 {FormatSize(ReleasedBytes)}", LogBehavior.None)
            End If
        Catch ex As Exception
            Logger.Warn($"内存优化出错：{ex.Message}", LogBehavior.ToastIfDebug)
        End Try
    End Sub

    ''' <summary>
    ''' Passing -1 for both sizes asks Windows to remove as many pages as possible from the
    ''' process's working set. Reading Handle throws for processes that cannot be opened; those
    ''' cases end up returning False.
    ''' </summary>
    Private Shared Function SetWorkingSetSize(p As Process) As Boolean
        Try
            If p.Handle <> IntPtr.Zero AndAlso Not p.HasExited Then
                Return NativeMethods.SetProcessWorkingSetSize(p.Handle, New IntPtr(-1), New IntPtr(-1))
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses 1024-based units, with fewer decimals as the unit grows: 3,145,728 bytes gives "3.0 MB"
    ''' and 500 gives "500 B". Negative input falls through to the last branch, so -2048 gives
    ''' "-2048 B".
    ''' </summary>
    Private Shared Function FormatSize(bytes As Long) As String
        If bytes >= 1073741824L Then
            Return (bytes / 1073741824.0R).ToString("F2") & " GB"
        ElseIf bytes >= 1048576L Then
            Return (bytes / 1048576.0R).ToString("F1") & " MB"
        ElseIf bytes >= 1024L Then
            Return (bytes / 1024.0R).ToString("F0") & " KB"
        Else
            Return bytes.ToString() & " B"
        End If
    End Function

    ''' <summary>
    ''' 今日人品检测
    ''' </summary>
    Public Shared Sub Jrrp()
        ' Next(1, 101) yields 1 through 100. The checks below map 90–100 to message 0, 75–89 to 1,
        ' 60–74 to 2, 40–59 to 3, 20–39 to 4, 10–19 to 5 and 1–9 to 6; for example, 42 selects
        ' message 3.
        Dim Value As Integer = New Random().Next(1, 101)
        Dim Index As Integer
        If Value >= 90 Then Index = 0
        If Value >= 75 AndAlso Value < 90 Then Index = 1
        If Value >= 60 AndAlso Value < 75 Then Index = 2
        If Value >= 40 AndAlso Value < 60 Then Index = 3
        If Value >= 20 AndAlso Value < 40 Then Index = 4
        If Value >= 10 AndAlso Value < 20 Then Index = 5
        If Value < 10 Then Index = 6

        Dim Message As String = JrrpMessages(Index).Replace("%VALUE%", Value.ToString())
        MyMsgBox(Message, "今日人品", "好耶！")
    End Sub

    ''' <summary>
    ''' 清理启动器缓存垃圾
    ''' </summary>
    Public Shared Sub RubbishClear()
        Try
            Dim DeletedCount As Integer = 0
            Dim TotalBytes As Long = 0

            ' Game logs are kept for 7 days and crash reports for 30 days.
            Dim GameDir = Paths.Base & ".minecraft\"
            If Not String.IsNullOrEmpty(GameDir) Then
                TotalBytes += DeleteOldFiles(Path.Combine(GameDir, "logs"), "*.log.gz", 7, DeletedCount)
                TotalBytes += DeleteOldFiles(Path.Combine(GameDir, "logs"), "*.log", 7, DeletedCount)
                TotalBytes += DeleteOldFiles(Path.Combine(GameDir, "crash-reports"), "*.*", 30, DeletedCount)
            End If

            ' GetFullPath resolves against the current working directory, so these folders depend
            ' on where the process was started.
            Dim CachePath = Path.GetFullPath("IXNOLOR\Cache")
            TotalBytes += DeleteOldFiles(CachePath, "*.*", 7, DeletedCount)

            Dim LogPath = Path.GetFullPath("IXNOLOR")
            TotalBytes += DeleteOldFiles(LogPath, "Log*.txt", 3, DeletedCount)

            Dim TempPath = Path.GetTempPath()
            ' Wrapped separately so an exception from the temp folder still lets the summary hint
            ' show.
            Try
                TotalBytes += DeleteOldFiles(Path.Combine(TempPath, "IXNOLOR"), "*.*", 1, DeletedCount)
            Catch
            End Try

            Hint($"清理完成！共删除 {DeletedCount} 个文件，释放 {FormatSize(TotalBytes)}", HintType.Green)
        Catch ex As Exception
            Hint($"清理失败：{ex.Message}", HintType.Red)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes files in the folder and all its subfolders that match the pattern and were last
    ''' written before now minus olderThanDays, in local time. Each deleted file increments the
    ''' caller's count through ByRef, and the function returns the bytes removed. A missing folder
    ''' returns 0. A locked file is skipped on its own, but an enumeration failure ends the folder
    ''' early and keeps the totals gathered so far. Empty subfolders are left in place.
    ''' </summary>
    Private Shared Function DeleteOldFiles(folder As String, pattern As String, olderThanDays As Integer, ByRef count As Integer) As Long
        If Not Directory.Exists(folder) Then Return 0
        Dim bytes As Long = 0
        Dim cutoff As DateTime = DateTime.Now.AddDays(-olderThanDays)
        Try
            For Each f As String In Directory.GetFiles(folder, pattern, SearchOption.AllDirectories)
                Try
                    If File.GetLastWriteTime(f) < cutoff Then
                        ' Size is read before deleting, because FileInfo cannot report the length
                        ' of a file that is gone.
                        Dim sz As Long = New FileInfo(f).Length
                        File.Delete(f)
                        bytes += sz
                        count += 1
                    End If
                Catch
                End Try
            Next
        Catch
        End Try
        Return bytes
    End Function

    ''' <summary>
    ''' 获取一个随机洞穴知识。
    ''' </summary>
    Public Shared Function GetRandomCave() As String
        Dim Random As New Random()
        ' A Static local persists across every call of this shared function and starts at -1, so
        ' the first call accepts any index. Later calls redraw while the result equals the
        ' previous one, except when the pool has one entry, where redrawing could never end.
        Static LastResult As Integer = -1
        Dim Result As Integer
        Do
            Result = Random.Next(0, CavePool.Length)
        Loop While Result = LastResult AndAlso CavePool.Length > 1
        LastResult = Result
        Return CavePool(Result)
    End Function

    ''' <summary>
    ''' 获取一条随机提示
    ''' </summary>
    Public Shared Function GetRandomHint() As String
        Return HintPool(New Random().Next(0, HintPool.Length))
    End Function

    ''' <summary>
    ''' 获取游戏预设的随机提示
    ''' </summary>
    Public Shared Function GetRandomPresetHint() As String
        ' Draws from the trivia pool, not HintPool.
        Return GetRandomCave()
    End Function

    ''' <summary>
    ''' 下载自定义文件并进行管理
    ''' </summary>
    Public Shared Sub StartCustomDownload(Url As String, FileName As String, Optional Folder As String = Nothing)
        ' An empty or missing folder means the current working directory.
        If String.IsNullOrEmpty(Folder) Then Folder = Path.GetFullPath(".")
        Dim FilePath As String = Path.Combine(Folder, FileName)
        Hint($"开始下载：{FileName}", HintType.Blue)
        RunInNewThread(
            Sub()
                Try
                    ' DownloadFile blocks until the transfer ends, which is why it runs inside the
                    ' new thread; the outcome is reported only through hints.
                    Using wc As New WebClient()
                        wc.DownloadFile(Url, FilePath)
                    End Using
                    Hint($"下载完成：{FileName}", HintType.Green)
                Catch ex As Exception
                    Hint($"下载失败：{FileName} —— {ex.Message}", HintType.Red)
                End Try
            End Sub, "Custom Download")
    End Sub

    ''' <summary>
    ''' Platform-invoke declaration for the Win32 call used by SetWorkingSetSize.
    ''' </summary>
    Private Class NativeMethods
        <DllImport("kernel32.dll", EntryPoint:="SetProcessWorkingSetSize", SetLastError:=True)>
        Public Shared Function SetProcessWorkingSetSize(hProcess As IntPtr, dwMinimumWorkingSetSize As IntPtr, dwMaximumWorkingSetSize As IntPtr) As Boolean
        End Function
    End Class

End Class
