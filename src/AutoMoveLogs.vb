''' <summary>
''' Asked by Main.InsertDetected when a card with new logs is found: Yes moves them to the log
''' folder, No leaves them on the card. Both buttons close the dialog through their DialogResult.
''' </summary>
Public Class AutoMoveLogs
End Class
