Option Strict On
Option Explicit On

Namespace My

    'アプリケーション フレームワーク: mFrmSK0422 を起動フォームとします
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SK0422.mFrmSK0422
            AddHandler Me.MainForm.Load, AddressOf MainForm_Load
            AddHandler Me.MainForm.Shown, AddressOf MainForm_Shown
        End Sub

        'Mono は Load 中の Close（画面定義ファイルのエラー）も無視して Shown を起こすため、
        'Close されていれば（Mono の Form.closed）Shown を起こさず（Form.shown_raised）、表示処理のあとと同じく閉じます
        Private Sub MainForm_Load(ByVal sender As Object, ByVal e As Global.System.EventArgs)
            Const bf As Global.System.Reflection.BindingFlags = Global.System.Reflection.BindingFlags.NonPublic Or Global.System.Reflection.BindingFlags.Instance
            Dim fldClosed As Global.System.Reflection.FieldInfo = GetType(Global.System.Windows.Forms.Form).GetField("closed", bf)
            If fldClosed IsNot Nothing AndAlso CBool(fldClosed.GetValue(Me.MainForm)) Then
                GetType(Global.System.Windows.Forms.Form).GetField("shown_raised", bf).SetValue(Me.MainForm, True)
                Me.MainForm.BeginInvoke(New Global.System.EventHandler(AddressOf MainForm_Shown), Me.MainForm, Global.System.EventArgs.Empty)
            End If
        End Sub

        'Mono は無効なフォームの Close を無視するため、表示処理（範囲指定画面）が終わっても
        '開いていれば、有効にして閉じます
        Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As Global.System.EventArgs)
            If Not Me.MainForm.IsDisposed Then
                Me.MainForm.Enabled = True
                Me.MainForm.Close()
            End If
        End Sub
    End Class
End Namespace
