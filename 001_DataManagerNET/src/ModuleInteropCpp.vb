' Declares the entry points of two native libraries, AnomalyDetector.dll and
' GPRScout_Processing.dll, all called with the cdecl convention and all returning Int32. Each
' library has an Init that takes raw sampling counts and steps, a GetInit with ByRef outputs,
' calls to set and get data, and a SetEps; the GPR library also has SkyCalibration and EndACQ.
Imports System.Runtime.InteropServices

Module ModuleInteropCpp
    ''' <summary>
    ''' Public flag initialised to False; nothing in this module sets it.
    ''' </summary>
    Public SkyCalibrationDone As Boolean = False

    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_Init", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function AnomalyDetector_Init(ByVal nCT_RAW As Int32, ByVal nZ_RAW As Int32, ByVal sampl_DT_RAW As Single, ByVal sampl_CT_RAW As Single, ByVal sampl_Z_RAW As Single, ByVal eps As Single) As Int32
    End Function
    ''' <summary>
    ''' The ByRef Single is marshalled as a pointer to a float, and the scan buffer is passed
    ''' through it.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_SetData", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function AnomalyDetector_SetData(ByRef TSCAN_RAW As Single) As Int32
    End Function
    ''' <summary>
    ''' The ByRef arguments are passed as pointers, so the native side can write sizes, steps and
    ''' the delay back into them.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_GetInit", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function AnomalyDetector_GetInit(ByRef TSCnCT_DET As Int32, ByRef nZ_DET As Int32, ByRef sampl_CT_DET As Single, ByRef sampl_Z_DET As Single, ByRef delay As Single) As Int32
    End Function
    ''' <summary>
    ''' The output buffer here is declared as Int32, unlike the Single input buffer of SetData.
    ''' </summary>
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_GetData", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function AnomalyDetector_GetData(ByRef TSCAN_DET As Int32) As Int32
    End Function
    <DllImport("AnomalyDetector.dll", EntryPoint:="AnomalyDetector_SetEps", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function AnomalyDetector_SetEps(ByVal Eps As Single) As Int32
    End Function
    ''' <summary>
    ''' Takes the same first six parameters as AnomalyDetector_Init, followed by a frequency range,
    ''' h_ref and two lobe widths.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_Init", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_Init(ByVal nCT_RAW As Int32, ByVal nZ_RAW As Int32, ByVal sampl_DT_RAW As Single, ByVal sampl_CT_RAW As Single, ByVal sampl_Z_RAW As Single, ByVal eps As Single, ByVal freq_min As Single, ByVal freq_max As Single, ByVal h_ref As Single, ByVal lobo_dt As Single, ByVal lobo_ct As Single) As Int32
    End Function
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_GetInit", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_GetInit(ByRef TSCnCT_DET As Int32, ByRef nZ_DET As Int32, ByRef sampl_CT_DET As Single, ByRef sampl_Z_DET As Single, ByRef delay As Single) As Int32
    End Function
    ''' <summary>
    ''' Set and get both use a ByRef Single buffer, marshalled as a float pointer in each direction.
    ''' </summary>
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SetTScan", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_SetTScan(ByRef Buffer As Single) As Int32
    End Function
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_GetTScan", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_GetTScan(ByRef Buffer As Single) As Int32
    End Function
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SkyCalibration", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_SkyCalibration() As Int32
    End Function
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_EndACQ", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_EndACQ() As Int32
    End Function
    <DllImport("GPRScout_Processing.dll", EntryPoint:="GPR_SetEps", CallingConvention:=CallingConvention.Cdecl)> _
    Public Function GPR_SetEps(ByVal Eps As Single) As Int32
    End Function

End Module
