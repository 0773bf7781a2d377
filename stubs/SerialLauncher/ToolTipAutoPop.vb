' Stand-in for a gap of Mono 6.8's ToolTip, which the launcher applies beside its serial ones. Mono
' draws tooltips itself, with a Windows Forms Timer: it keeps the initial and reshow delays at 1 ms
' or more, but gives the auto-pop delay to Timer.Interval as it is, and Interval refuses 0. The
' program's ToolTip1 has AutomaticDelay 0, so the first tooltip shown ended the program. Here an
' auto-pop delay below 1 keeps the tooltip up until the mouse leaves.
Imports System.Windows.Forms
Imports HarmonyLib

Public Module ToolTipAutoPop
    Public Sub Lücke_schließen()
        Dim h As New Harmony("tooltip-autopop")
        h.Patch(AccessTools.Method(GetType(ToolTip), "timer_Tick"), New HarmonyMethod(GetType(ToolTipAutoPop), NameOf(Vor_timer_Tick)))
    End Sub

    Private Sub Vor_timer_Tick(ByRef ___autopop_delay As Integer)
        If ___autopop_delay < 1 Then ___autopop_delay = Integer.MaxValue
    End Sub
End Module
