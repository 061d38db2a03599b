' Stand-in for the USB fingerprint sensor API (FingerPrintUsbCS.FingerPrintUsb) used by the DAP
' capture: the sensor's frame is finger.bmp of the device folder, read as 8-bit grey pixels.
' Without that file no finger is on the sensor.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace FingerPrintUsbCS

    Public Class FingerPrintUsb

        Public Enum STerrCodeEnum
            ST_OK = 0
            ST_ERR_NOT_INITIALIZED = -1
            ST_ERR_NOT_OPEN = -2
            ST_ERR_BUFFER_TOO_SMALL = -3
            ST_ERR_BAD_IMAGE = -4
            ST_ERR_NO_FINGER = -25
        End Enum

        Public Structure SensorDescr
            Public ImageHeight As Integer
            Public ImageWidth As Integer
        End Structure

        ' Frame size when no print lies on the sensor at STOpen.
        Private Const DEFAULT_HEIGHT As Integer = 360
        Private Const DEFAULT_WIDTH As Integer = 256

        Private Shared s_bInitialized As Boolean
        Private Shared s_bOpen As Boolean
        Private Shared s_oSensor As SensorDescr

        Public Shared Function STInitialize(ByVal iPort As Integer, ByVal iFlags As Integer) As STerrCodeEnum
            s_bInitialized = True
            Return STerrCodeEnum.ST_OK
        End Function

        Public Shared Function STAuthentify(ByVal oHash() As Byte, ByVal oReply() As Byte) As STerrCodeEnum
            If Not s_bInitialized Then Return STerrCodeEnum.ST_ERR_NOT_INITIALIZED
            Return STerrCodeEnum.ST_OK
        End Function

        ' The frame size is the platen image's size (a default size when the platen is empty).
        Public Shared Function STOpen(ByRef oSensor As SensorDescr) As STerrCodeEnum
            If Not s_bInitialized Then Return STerrCodeEnum.ST_ERR_NOT_INITIALIZED
            s_oSensor.ImageHeight = DEFAULT_HEIGHT
            s_oSensor.ImageWidth = DEFAULT_WIDTH
            Dim sFile As String = DeviceFolder.PathOf("finger.bmp")
            If File.Exists(sFile) Then
                Try
                    Using oBmp As New Bitmap(sFile)
                        s_oSensor.ImageHeight = oBmp.Height
                        s_oSensor.ImageWidth = oBmp.Width
                    End Using
                Catch
                    Return STerrCodeEnum.ST_ERR_BAD_IMAGE
                End Try
            End If
            oSensor = s_oSensor
            s_bOpen = True
            Return STerrCodeEnum.ST_OK
        End Function

        ' Fills oImage with one frame, row by row, one grey byte a pixel (the platen image scaled
        ' to the sensor's size); ST_ERR_NO_FINGER while the platen is empty.
        Public Shared Function STGrabBestSett(ByVal oImage() As Byte, ByVal iSize As Integer) As STerrCodeEnum
            If Not s_bOpen Then Return STerrCodeEnum.ST_ERR_NOT_OPEN
            Dim iWidth As Integer = s_oSensor.ImageWidth
            Dim iHeight As Integer = s_oSensor.ImageHeight
            If oImage Is Nothing OrElse iSize < iWidth * iHeight OrElse oImage.Length < iWidth * iHeight Then Return STerrCodeEnum.ST_ERR_BUFFER_TOO_SMALL
            Dim sFile As String = DeviceFolder.PathOf("finger.bmp")
            If Not File.Exists(sFile) Then Return STerrCodeEnum.ST_ERR_NO_FINGER
            Try
                Using oSource As New Bitmap(sFile), oFrame As New Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(oFrame)
                        g.DrawImage(oSource, 0, 0, iWidth, iHeight)
                    End Using
                    Dim oData As BitmapData = oFrame.LockBits(New Rectangle(0, 0, iWidth, iHeight), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                    Dim oRow(oData.Stride * iHeight - 1) As Byte
                    Runtime.InteropServices.Marshal.Copy(oData.Scan0, oRow, 0, oRow.Length)
                    oFrame.UnlockBits(oData)
                    For y As Integer = 0 To iHeight - 1
                        For x As Integer = 0 To iWidth - 1
                            Dim i As Integer = y * oData.Stride + x * 3
                            oImage(y * iWidth + x) = CByte((oRow(i) * 114 + oRow(i + 1) * 587 + oRow(i + 2) * 299) \ 1000)
                        Next
                    Next
                End Using
            Catch
                Return STerrCodeEnum.ST_ERR_BAD_IMAGE
            End Try
            Return STerrCodeEnum.ST_OK
        End Function

        Public Shared Function STClose() As STerrCodeEnum
            If Not s_bOpen Then Return STerrCodeEnum.ST_ERR_NOT_OPEN
            s_bOpen = False
            Return STerrCodeEnum.ST_OK
        End Function

        Public Shared Function STTerminate() As STerrCodeEnum
            If Not s_bInitialized Then Return STerrCodeEnum.ST_ERR_NOT_INITIALIZED
            s_bOpen = False
            s_bInitialized = False
            Return STerrCodeEnum.ST_OK
        End Function

    End Class

End Namespace
