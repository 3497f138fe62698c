''' <summary>
''' Exposes the native AngeloRTV.DLL video-capture library to .NET through Declare statements, so
''' each routine here is a direct platform call with no managed logic around it. Most calls select a
''' port by a Short port number, while the serial, EEPROM, watchdog and trigger-start calls take a
''' card number instead, and every call returns a Short status. Frames reach managed code in three
''' ways: as an unmanaged address from Sync_Grab or Get_Frame, copied into a caller's buffer by
''' Copy_Frame, or pushed through the CallBack delegate.
''' </summary>
Module AngeloRTV

Declare Function AngeloRTV_Initial Lib "AngeloRTV.DLL" (ByVal PortNo As Short) As Short
Declare Function AngeloRTV_Close Lib "AngeloRTV.DLL" (ByVal PortNo As Short) As Short
Declare Function AngeloRTV_Software_Reset Lib "AngeloRTV.DLL" (ByVal PortNo As Short) As Short
''' <summary>
''' The serial number comes back split across two ByRef Integer outputs, so the caller supplies both
''' variables and combines them.
''' </summary>
Declare Function AngeloRTV_Read_Serial Lib "AngeloRTV.DLL" (ByVal CardNo As Short, ByRef HighByte As Integer, ByRef LowByte As Integer) As Short
''' <summary>
''' Takes no port or card number, so it reports versions for the library as a whole; Reserved must
''' still be passed as a writable variable.
''' </summary>
Declare Function AngeloRTV_Get_Version Lib "AngeloRTV.DLL" (ByRef DriverVersion As Integer, ByRef DLLVersion As Integer, ByRef Reserved As Integer) As Short
Declare Function AngeloRTV_Set_Image_Config Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal ConfigIndex As Byte, ByVal Value As Byte) As Short
Declare Function AngeloRTV_Get_Image_Config Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal ConfigIndex As Byte, ByRef Value As Byte) As Short
Declare Function AngeloRTV_Set_Color_Format Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal ColorFormat As Byte) As Short
Declare Function AngeloRTV_Get_Color_Format Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef ColorFormat As Byte) As Short
Declare Function AngeloRTV_Set_Video_Format Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Value As Byte) As Short
Declare Function AngeloRTV_Get_Video_Format Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Value As Byte) As Short
''' <summary>
''' Offsets and active sizes are whole-pixel Integers, while the scale factors are Doubles passed by
''' value.
''' </summary>
Declare Function AngeloRTV_Set_Image_Geometric Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal X_Offset As Integer, ByVal Y_Offset As Integer, ByVal X_Active As Integer, ByVal Y_Active As Integer, ByVal X_Scale As Double, ByVal Y_Scale As Double) As Short
Declare Function AngeloRTV_Detect_Video_Format Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Value As Byte) As Short
Declare Function AngeloRTV_Capture_Start Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal CaptureNo As Integer) As Short
Declare Function AngeloRTV_Capture_Stop Lib "AngeloRTV.DLL" (ByVal PortNo As Short) As Short
Declare Function AngeloRTV_Select_Channel Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Multiplex As Short) As Short
Declare Function AngeloRTV_Capture_Config Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Start_Field As Integer) As Short
''' <summary>
''' Start_Address receives a pointer into unmanaged memory, not a managed array; read it with
''' Marshal methods, limited to Size_byte bytes, and use Width and Height to interpret it.
''' </summary>
Declare Function AngeloRTV_Sync_Grab Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Start_Address As IntPtr, ByRef Width As Integer, ByRef Height As Integer, ByRef Size_byte As Integer) As Short
Declare Function AngeloRTV_Set_GPIO_Sts Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Status As Byte) As Short
Declare Function AngeloRTV_Get_GPIO_Sts Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Status As Byte) As Short
Declare Function AngeloRTV_Write_EEPROM Lib "AngeloRTV.DLL" (ByVal CardNo As Short, ByVal address As Byte, ByVal Value As Byte) As Short
Declare Function AngeloRTV_Read_EEPROM Lib "AngeloRTV.DLL" (ByVal CardNo As Short, ByVal address As Byte, ByRef Value As Byte) As Short
Declare Function AngeloRTV_Set_GPIO_Int_Logic Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal logic As Short) As Short
Declare Function AngeloRTV_Set_LED_Sts Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Status As Byte) As Short
Declare Function AngeloRTV_Set_Int_Event Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef hEvent As Integer) As Short
''' <summary>
''' The marshaller turns the delegate into a native function pointer that stays valid only while the
''' delegate is alive, so the caller must hold a reference to it for as long as the DLL may call it.
''' </summary>
Declare Function AngeloRTV_Set_Callback Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal Call_Back As AngeloRTV.CallBack) As Short
Declare Function AngeloRTV_Get_Int_Status Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef IntStatus As Integer) As Short
Declare Function AngeloRTV_Set_WDT Lib "AngeloRTV.DLL" (ByVal CardNo As Short, ByVal enable As Short, ByVal interval As Short) As Short
Declare Function AngeloRTV_Trigger_Config Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByVal interval As Short) As Short
Declare Function AngeloRTV_Trigger_Start Lib "AngeloRTV.DLL" (ByVal CardNo As Short, ByVal Multiplex As Short) As Short
Declare Function AngeloRTV_Get_Frame Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Start_Address As IntPtr, ByRef Width As Integer, ByRef Height As Integer, ByRef Size_byte As Integer) As Short
''' <summary>
''' Declare without a charset modifier marshals FileName as an ANSI string.
''' </summary>
Declare Function AngeloRTV_Save_File Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef FileName As String, ByVal FileFormat As Byte, ByVal nQuality As Integer) As Short
''' <summary>
''' Passing the first element of a Byte array ByRef gives the DLL that element's address, and
''' Size_byte should not exceed the array's length.
''' </summary>
Declare Function AngeloRTV_Copy_Frame Lib "AngeloRTV.DLL" (ByVal PortNo As Short, ByRef Dest_Address As Byte, ByVal Size_byte As Integer) As Short
''' <summary>
''' The DLL calls this with the frame buffer's unmanaged address and the port it came from.
''' </summary>
Public Delegate Sub CallBack(ByVal VideoBufferaddress As IntPtr, ByVal PortNo As Short)
End Module
