' Warning before Send to Office (mainFormFirm.btnTransferSendToOffice_Click): SWDContinue with the
' firm's transfer.
Friend Class STOContinue
    Inherits SWDContinue

    Protected Overrides Sub RunTransfer()
        mainFormFirm.FirmTO2()
    End Sub

End Class
