' Mono の Windows Forms が .NET と違う振る舞いをする所を、プログラムが頼る範囲だけ補う。

''' <summary>
''' .NET では Shown は最初に表示した時だけ起きるが、Mono では表示し直すたびに起きる。
''' 再接続 (メニューの F8) で接続先選択画面へ戻った時に FrmStart_Shown の自動ログインが
''' もう一度走らないよう、最初の一回だけ通す。
''' </summary>
Partial Class FrmStart
    Private m_blnShown As Boolean

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If m_blnShown Then Exit Sub
        m_blnShown = True
        MyBase.OnShown(e)
    End Sub
End Class
