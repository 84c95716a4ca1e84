' Stand-in for GDAL's .NET bindings (OSGeo.GDAL, OSGeo.OGR, OSGeo.OSR), which FWTools shipped and no
' registry here serves. It holds only the members that Form1 calls, each handing on to Debian's libgdal
' (libgdal.so from libgdal-dev) through its C API. A call throws with GDAL's message when GDAL reports an
' error of class failure or fatal during it; the SpatialReference calls that give back an OGRErr also throw
' when it isn't 0, as the bindings did. File names may be joined with "\", as the Windows bindings
' accepted; they are handed on with "/". Strings go to GDAL as they are (LPStr), not as Declare's
' by-reference VB strings.
Imports System.Runtime.InteropServices

Namespace GDAL

    Public Enum Access
        GA_ReadOnly = 0
        GA_Update = 1
    End Enum

    Public Enum DataType
        GDT_Byte = 1
        GDT_Float32 = 6
    End Enum

    Public Class Gdal
        Private Declare Sub GDALAllRegister Lib "gdal" ()
        Private Declare Function GDALOpen Lib "gdal" (<MarshalAs(UnmanagedType.LPStr)> ByVal name As String, ByVal access As Access) As IntPtr
        Private Declare Function GDALGetDriverByName Lib "gdal" (<MarshalAs(UnmanagedType.LPStr)> ByVal name As String) As IntPtr
        Private Declare Sub CPLErrorReset Lib "gdal" ()
        Private Declare Function CPLGetLastErrorType Lib "gdal" () As Integer
        Private Declare Function CPLGetLastErrorMsg Lib "gdal" () As IntPtr

        Public Shared Sub AllRegister()
            GDALAllRegister()
        End Sub

        Public Shared Function Open(ByVal name As String, ByVal access As Access) As Dataset
            Return New Dataset(Checked(Function() GDALOpen(FileName(name), access)))
        End Function

        Public Shared Function GetDriverByName(ByVal name As String) As Driver
            Dim handle As IntPtr = GDALGetDriverByName(name)
            If handle = IntPtr.Zero Then Return Nothing
            Return New Driver(handle)
        End Function

        ' Runs one call of GDAL's; throws when it reports a failure (3) or fatal (4) error.
        Friend Shared Function Checked(Of T)(ByVal nativeCall As Func(Of T)) As T
            CPLErrorReset()
            Dim value As T = nativeCall()
            If CPLGetLastErrorType() >= 3 Then Throw New ApplicationException(Marshal.PtrToStringAnsi(CPLGetLastErrorMsg()))
            Return value
        End Function

        ' Throws when a call gives back an OGRErr other than 0 (OGRERR_NONE).
        Friend Shared Function Succeeded(ByVal err As Integer) As Integer
            If err <> 0 Then Throw New ApplicationException("OGR Error: " & err)
            Return err
        End Function

        Friend Shared Function FileName(ByVal name As String) As String
            Return name.Replace("\", "/")
        End Function

        Friend Shared Function Text(ByVal pointer As IntPtr) As String
            If pointer = IntPtr.Zero Then Return Nothing
            Return Marshal.PtrToStringAnsi(pointer)
        End Function
    End Class

    Public Class Driver
        Private Declare Function GDALCreate Lib "gdal" (ByVal driver As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal name As String, ByVal x As Integer, ByVal y As Integer, ByVal bands As Integer, ByVal type As DataType, ByVal options As String()) As IntPtr
        Private ReadOnly handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function Create(ByVal name As String, ByVal x As Integer, ByVal y As Integer, ByVal bands As Integer, ByVal type As DataType, ByVal options As String()) As Dataset
            ' GDAL reads the options up to a null entry.
            If options IsNot Nothing Then ReDim Preserve options(options.Length)
            Return New Dataset(Gdal.Checked(Function() GDALCreate(handle, Gdal.FileName(name), x, y, bands, type, options)))
        End Function
    End Class

    ''' <summary>
    ''' Unlike the bindings' Dataset, whose finalizer closes it, this class has no finalizer. A
    ''' dataset that is never disposed stays open, and a file made by Create may not be written out.
    ''' </summary>
    Public Class Dataset
        Implements IDisposable
        Private Declare Function GDALGetProjectionRef Lib "gdal" (ByVal dataset As IntPtr) As IntPtr
        Private Declare Function GDALSetProjection Lib "gdal" (ByVal dataset As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal wkt As String) As Integer
        Private Declare Function GDALGetGeoTransform Lib "gdal" (ByVal dataset As IntPtr, <Out()> ByVal transform As Double()) As Integer
        Private Declare Function GDALSetGeoTransform Lib "gdal" (ByVal dataset As IntPtr, ByVal transform As Double()) As Integer
        Private Declare Function GDALGetRasterXSize Lib "gdal" (ByVal dataset As IntPtr) As Integer
        Private Declare Function GDALGetRasterYSize Lib "gdal" (ByVal dataset As IntPtr) As Integer
        Private Declare Function GDALGetRasterBand Lib "gdal" (ByVal dataset As IntPtr, ByVal band As Integer) As IntPtr
        Private Declare Sub GDALClose Lib "gdal" (ByVal dataset As IntPtr)
        Private handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function GetProjection() As String
            Return GetProjectionRef()
        End Function

        Public Function GetProjectionRef() As String
            Return Gdal.Text(Gdal.Checked(Function() GDALGetProjectionRef(handle)))
        End Function

        Public Sub GetGeoTransform(ByVal argout As Double())
            Gdal.Checked(Function() GDALGetGeoTransform(handle, argout))
        End Sub

        ''' <summary>
        ''' The bindings return GDAL's CPLErr from SetGeoTransform, but here that result is dropped.
        ''' Only an error of class failure or fatal reported during the call shows, as an exception.
        ''' </summary>
        Public Sub SetGeoTransform(ByVal argin As Double())
            Gdal.Checked(Function() GDALSetGeoTransform(handle, argin))
        End Sub

        ''' <summary>
        ''' As with SetGeoTransform, the CPLErr that the bindings return is dropped here.
        ''' </summary>
        Public Sub SetProjection(ByVal wkt As String)
            Gdal.Checked(Function() GDALSetProjection(handle, wkt))
        End Sub

        Public ReadOnly Property RasterXSize() As Integer
            Get
                Return GDALGetRasterXSize(handle)
            End Get
        End Property

        Public ReadOnly Property RasterYSize() As Integer
            Get
                Return GDALGetRasterYSize(handle)
            End Get
        End Property

        Public Function GetRasterBand(ByVal number As Integer) As Band
            Return New Band(Gdal.Checked(Function() GDALGetRasterBand(handle, number)))
        End Function

        ' Closing writes the file out; a second Dispose does nothing.
        Public Sub Dispose() Implements IDisposable.Dispose
            If handle <> IntPtr.Zero Then GDALClose(handle)
            handle = IntPtr.Zero
        End Sub
    End Class

    Public Class Band
        Private Declare Function GDALFillRaster Lib "gdal" (ByVal band As IntPtr, ByVal real As Double, ByVal imaginary As Double) As Integer
        Private ReadOnly handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function Fill(ByVal real As Double, ByVal imaginary As Double) As Integer
            Return Gdal.Checked(Function() GDALFillRaster(handle, real, imaginary))
        End Function
    End Class

End Namespace

Namespace OGR

    Public Class Ogr
        Private Declare Sub OGRRegisterAll Lib "gdal" ()
        Private Declare Function OGROpen Lib "gdal" (<MarshalAs(UnmanagedType.LPStr)> ByVal name As String, ByVal update As Integer, ByVal driver As IntPtr) As IntPtr

        Public Shared Sub RegisterAll()
            OGRRegisterAll()
        End Sub

        ' Nothing when the file can't be opened.
        Public Shared Function Open(ByVal name As String, ByVal update As Integer) As DataSource
            Dim handle As IntPtr = OGROpen(GDAL.Gdal.FileName(name), update, IntPtr.Zero)
            If handle = IntPtr.Zero Then Return Nothing
            Return New DataSource(handle)
        End Function
    End Class

    ''' <summary>
    ''' Like Dataset here, and unlike the bindings' DataSource, this class has no finalizer, so only
    ''' Dispose destroys the native data source.
    ''' </summary>
    Public Class DataSource
        Implements IDisposable
        Private Declare Function OGR_DS_GetLayerCount Lib "gdal" (ByVal source As IntPtr) As Integer
        Private Declare Function OGR_DS_GetLayer Lib "gdal" (ByVal source As IntPtr, ByVal index As Integer) As IntPtr
        Private Declare Function OGR_DS_ExecuteSQL Lib "gdal" (ByVal source As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal sql As String, ByVal filter As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal dialect As String) As IntPtr
        Private Declare Sub OGR_DS_ReleaseResultSet Lib "gdal" (ByVal source As IntPtr, ByVal layer As IntPtr)
        Private Declare Sub OGR_DS_Destroy Lib "gdal" (ByVal source As IntPtr)
        Private handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function GetLayerCount() As Integer
            Return OGR_DS_GetLayerCount(handle)
        End Function

        Public Function GetLayerByIndex(ByVal index As Integer) As Layer
            Return New Layer(GDAL.Gdal.Checked(Function() OGR_DS_GetLayer(handle, index)))
        End Function

        Public Function ExecuteSQL(ByVal sql As String, ByVal spatialFilter As Geometry, ByVal dialect As String) As Layer
            Dim filter As IntPtr = If(spatialFilter Is Nothing, IntPtr.Zero, spatialFilter.handle)
            Return New Layer(GDAL.Gdal.Checked(Function() OGR_DS_ExecuteSQL(handle, sql, filter, dialect)))
        End Function

        ' Hands back a layer that ExecuteSQL made; disposing the layer does not.
        Public Sub ReleaseResultSet(ByVal layer As Layer)
            OGR_DS_ReleaseResultSet(handle, layer.handle)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If handle <> IntPtr.Zero Then OGR_DS_Destroy(handle)
            handle = IntPtr.Zero
        End Sub
    End Class

    Public Class Layer
        Implements IDisposable
        Private Declare Function OGR_L_GetFeatureCount Lib "gdal" (ByVal layer As IntPtr, ByVal force As Integer) As Long
        Private Declare Sub OGR_L_SetSpatialFilterRect Lib "gdal" (ByVal layer As IntPtr, ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
        Private Declare Function OGR_L_GetNextFeature Lib "gdal" (ByVal layer As IntPtr) As IntPtr
        Private Declare Function OGR_L_GetExtent Lib "gdal" (ByVal layer As IntPtr, <[In](), Out()> ByVal extent As Envelope, ByVal force As Integer) As Integer
        Friend handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function GetFeatureCount(ByVal force As Integer) As Long
            Return GDAL.Gdal.Checked(Function() OGR_L_GetFeatureCount(handle, force))
        End Function

        Public Sub SetSpatialFilterRect(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
            OGR_L_SetSpatialFilterRect(handle, minX, minY, maxX, maxY)
        End Sub

        ' Nothing after the last feature.
        Public Function GetNextFeature() As Feature
            Dim feature As IntPtr = OGR_L_GetNextFeature(handle)
            If feature = IntPtr.Zero Then Return Nothing
            Return New Feature(feature)
        End Function

        Public Function GetExtent(ByVal extent As Envelope, ByVal force As Integer) As Integer
            Return GDAL.Gdal.Checked(Function() OGR_L_GetExtent(handle, extent, force))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The layer belongs to its data source, which frees it.
            handle = IntPtr.Zero
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the bindings' Feature, this class has no Dispose. The native feature is destroyed
    ''' only when the finalizer runs.
    ''' </summary>
    Public Class Feature
        Private Declare Function OGR_F_GetFID Lib "gdal" (ByVal feature As IntPtr) As Long
        Private Declare Function OGR_F_GetGeometryRef Lib "gdal" (ByVal feature As IntPtr) As IntPtr
        Private Declare Sub OGR_F_Destroy Lib "gdal" (ByVal feature As IntPtr)
        Private ReadOnly handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            Me.handle = handle
        End Sub

        Public Function GetFID() As Long
            Return OGR_F_GetFID(handle)
        End Function

        Public Function GetGeometryRef() As Geometry
            Dim geometry As IntPtr = OGR_F_GetGeometryRef(handle)
            If geometry = IntPtr.Zero Then Return Nothing
            Return New Geometry(geometry, Me)
        End Function

        Protected Overrides Sub Finalize()
            OGR_F_Destroy(handle)
        End Sub
    End Class

    Public Class Geometry
        Private Declare Sub OGR_G_GetEnvelope Lib "gdal" (ByVal geometry As IntPtr, <[In](), Out()> ByVal envelope As Envelope)
        Friend ReadOnly handle As IntPtr
        ' The feature that owns this geometry; held so that it lives as long as the geometry.
        Private ReadOnly owner As Feature

        Friend Sub New(ByVal handle As IntPtr, ByVal owner As Feature)
            Me.handle = handle
            Me.owner = owner
        End Sub

        Public Sub GetEnvelope(ByVal envelope As Envelope)
            OGR_G_GetEnvelope(handle, envelope)
        End Sub
    End Class

    ' Laid out as GDAL's OGREnvelope.
    <StructLayout(LayoutKind.Sequential)> _
    Public Class Envelope
        Public MinX As Double
        Public MaxX As Double
        Public MinY As Double
        Public MaxY As Double
    End Class

End Namespace

Namespace OSR

    ''' <summary>
    ''' Unlike the bindings' SpatialReference, this class has no Dispose. The native reference is
    ''' freed only by the finalizer.
    ''' </summary>
    Public Class SpatialReference
        Private Declare Function OSRNewSpatialReference Lib "gdal" (<MarshalAs(UnmanagedType.LPStr)> ByVal wkt As String) As IntPtr
        Private Declare Function OSRGetAuthorityCode Lib "gdal" (ByVal reference As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal key As String) As IntPtr
        Private Declare Function OSRSetFromUserInput Lib "gdal" (ByVal reference As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal definition As String) As Integer
        Private Declare Function OSRIsGeographic Lib "gdal" (ByVal reference As IntPtr) As Integer
        Private Declare Function OSRIsProjected Lib "gdal" (ByVal reference As IntPtr) As Integer
        Private Declare Function OSRExportToWkt Lib "gdal" (ByVal reference As IntPtr, ByRef wkt As IntPtr) As Integer
        Private Declare Function OSRGetLinearUnits Lib "gdal" (ByVal reference As IntPtr, ByVal name As IntPtr) As Double
        Private Declare Sub OSRDestroySpatialReference Lib "gdal" (ByVal reference As IntPtr)
        Private Declare Sub VSIFree Lib "gdal" (ByVal pointer As IntPtr)
        Private ReadOnly handle As IntPtr

        Public Sub New(ByVal wkt As String)
            handle = GDAL.Gdal.Checked(Function() OSRNewSpatialReference(wkt))
        End Sub

        ' Nothing when the reference has no such authority code.
        Public Function GetAuthorityCode(ByVal key As String) As String
            Return GDAL.Gdal.Text(GDAL.Gdal.Checked(Function() OSRGetAuthorityCode(handle, key)))
        End Function

        Public Function SetFromUserInput(ByVal definition As String) As Integer
            Return GDAL.Gdal.Succeeded(GDAL.Gdal.Checked(Function() OSRSetFromUserInput(handle, definition)))
        End Function

        Public Function IsGeographic() As Integer
            Return OSRIsGeographic(handle)
        End Function

        Public Function IsProjected() As Integer
            Return OSRIsProjected(handle)
        End Function

        Public Function ExportToWkt(ByRef argout As String) As Integer
            Dim wkt As IntPtr
            Dim result As Integer = GDAL.Gdal.Checked(Function() OSRExportToWkt(handle, wkt))
            argout = GDAL.Gdal.Text(wkt)
            VSIFree(wkt)
            Return GDAL.Gdal.Succeeded(result)
        End Function

        Public Function GetLinearUnits() As Double
            Return GDAL.Gdal.Checked(Function() OSRGetLinearUnits(handle, IntPtr.Zero))
        End Function

        Protected Overrides Sub Finalize()
            OSRDestroySpatialReference(handle)
        End Sub
    End Class

End Namespace
