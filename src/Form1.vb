''' <summary>
''' Runs on a button click: it prepares a QR context, has the native library set up its workspace,
''' and fills in encoding options and ten data bytes. It then asks the library to write the symbol
''' to a bitmap file, reports the result in a message box and releases the workspace.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ctxQrBig As tagQRCODECONTEXT
        ctxQrBig = New tagQRCODECONTEXT

        ' Initialize must come before any cData index is written, because the array is Nothing
        ' until then and these writes would throw.
        ctxQrBig.Initialize()

        ' The options are assigned after InitWorkSpace, so they override whatever the library
        ' stores in the context during setup.
        LibWrap.InitWorkSpace(ctxQrBig)

        ctxQrBig.nCorrectionLevel = 2
        ctxQrBig.nEncodeMode = 4
        ctxQrBig.bAutoConfigurate = 255
        ctxQrBig.cData(0) = &H39
        ctxQrBig.cData(1) = &H30
        ctxQrBig.cData(2) = &H31
        ctxQrBig.cData(3) = &H32
        ctxQrBig.cData(4) = &H33
        ctxQrBig.cData(5) = &H34
        ctxQrBig.cData(6) = &H35
        ctxQrBig.cData(7) = &H36
        ctxQrBig.cData(8) = &H37
        ctxQrBig.cData(9) = &H38
        ctxQrBig.nSize = 10
        ctxQrBig.nMargin = 20
        ctxQrBig.nPixelSize = 4


        If LibWrap.QRCodeEncode2File(ctxQrBig, "c:\pic4.bmp") Then
            MsgBox("SUccess, Trial version will replace some char of input with '*' randomly")
        Else
            MsgBox("failed")
        End If
        ' Runs on both the success and failure paths, pairing every InitWorkSpace call with a
        ' release.
        LibWrap.FreeWorkSpace(ctxQrBig)
    End Sub
End Class
