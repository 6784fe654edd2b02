''' <summary>
''' Receives Windows device-change messages and, when a volume arrives, reads its drive bitmask,
''' turns it into a drive letter and passes "X:" to Main.InsertDetected. The form hides itself
''' whenever it is activated, and every message still reaches the base WndProc.
''' </summary>
Public Class SDDetect
  Const DBT_DEVTYP_DEVICEINTERFACE As Int32 = 5
  Const DBT_DEVTYP_HANDLE As Int32 = 6
  Const BROADCAST_QUERY_DENY As Int32 = 1112363332

  Const WM_DEVICECHANGE As Int32 = &H219
  Const DBT_DEVICEARRIVAL As Int32 = &H8000
  Const DBT_DEVICEQUERYREMOVE As Int32 = &H8001
  Const DBT_DEVICEREMOVECOMPLETE As Int32 = &H8004
  Const DBT_DEVTYP_VOLUME As Int32 = &H2

  <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
  Public Structure DEV_BROADCAST_VOLUME
    Public dbcv_size As Int32
    Public dbcv_devicetype As Int32
    Public dbcv_reserved As Int32
    Public dbcv_unitmask As Int32
  End Structure

  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    '取得が必要なメッセージの時だけ処理を行う
    If m.Msg = WM_DEVICECHANGE Then

      Select Case m.WParam.ToInt32()

        Case DBT_DEVICEARRIVAL
          'デバイスが追加された

          'lParamから情報取得

          'dbcv_devicetypeがDBT_DEVTYP_VOLUMEか調べる
          If System.Runtime.InteropServices.Marshal.ReadInt32(m.LParam, 4) = DBT_DEVTYP_VOLUME Then
            'PDEV_BROADCAST_VOLUMEに変換
            Dim volume As DEV_BROADCAST_VOLUME = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, GetType(DEV_BROADCAST_VOLUME)), DEV_BROADCAST_VOLUME)
            'デバイスドライブ名を取得
            Dim driveLetter As Char = DriveMaskToLetter(volume.dbcv_unitmask)
            Main.InsertDetected(driveLetter & ":")
          End If

      End Select
    End If

    ' Runs for every message, so default window handling is kept.
    MyBase.WndProc(m)
  End Sub

  Private Shared Function DriveMaskToLetter(ByVal mask As Integer) As Char
    Const letters As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    Dim i As Integer = 0
    ' Counts halvings to find the highest set bit: mask &H4 gives v=2, then i=2, which is 'C'. A
    ' mask of 0 gives 'A', and a bit index of 26 or more falls through to '?'.
    Dim v As Integer = mask \ 2
    While v <> 0
      v \= 2
      i += 1
    End While
    If i < letters.Length Then
      Return letters.Chars(i)
    End If
    Return "?"c
  End Function

  Private Sub SDDetect_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    Me.Visible = False
  End Sub

End Class
