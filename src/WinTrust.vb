' Exposes Wintrust.dll catalog functions to find the catalog file holding a file's hash. A caller
' acquires an admin context, hashes an open file handle, enumerates a catalog from that hash and
' context, then reads the catalog path into CATALOG_INFO, passing handles between calls as IntPtr
' values.
Imports System.Runtime.InteropServices

Friend NotInheritable Class WinTrust
    ''' <summary>
    ''' A private constructor keeps the class uninstantiable, so it serves only as a holder of
    ''' shared declarations.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The Unicode charset marshals the embedded string as UTF-16 to match the wide-character
    ''' native structure.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure CATALOG_INFO
        ''' <summary>
        ''' Holds the structure size, which under this layout is 4 plus 260 two-byte characters, so
        ''' 524 bytes.
        ''' </summary>
        Public cbStruct As UInt32

        ''' <summary>
        ''' Marshals as a fixed inline buffer of 260 characters rather than a pointer, keeping the
        ''' structure size constant.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public wszCatalogFile As String
    End Structure

    ''' <summary>
    ''' https://learn.microsoft.com/en-us/windows/win32/api/wincrypt/nf-wincrypt-cryptcatadminacquirecontext
    ''' </summary>
    <DllImport("Wintrust.dll", EntryPoint:="CryptCATAdminAcquireContext")>
    Public Shared Function CryptCATAdminAcquireContext(
    ByRef Context As IntPtr, ByVal GUID As Int32, ByVal dwFlags As Int32) As Boolean
    End Function

    ''' <summary>
    ''' https://learn.microsoft.com/en-us/windows/win32/api/wincrypt/nf-wincrypt-cryptcatadmincalchashfromfilehandle
    ''' </summary>
    <DllImport("Wintrust.dll", EntryPoint:="CryptCATAdminCalcHashFromFileHandle")>
    Public Shared Function CryptCATAdminCalcHashFromFileHandle(
    ByVal fileHandle As IntPtr, ByRef hash As Int32,
    ByVal hashSize() As Byte, ByVal dwFlags As Int32) As Boolean
    End Function

    ''' <summary>
    ''' https://learn.microsoft.com/en-us/windows/win32/seccrypto/cryptcatadminenumcatalogfromhash
    ''' </summary>
    <DllImport("Wintrust.dll", EntryPoint:="CryptCATAdminEnumCatalogFromHash")>
    Public Shared Function CryptCATAdminEnumCatalogFromHash(
    ByVal context As IntPtr, ByVal hash() As Byte, ByVal hashSize As Int32,
    ByVal dwFlags As Int32, ByRef prevContext As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' https://learn.microsoft.com/en-us/windows/win32/api/wincrypt/nf-wincrypt-cryptcatcataloginfofromcontext
    ''' </summary>
    <DllImport("Wintrust.dll", EntryPoint:="CryptCATCatalogInfoFromContext")>
    Public Shared Function CryptCATCatalogInfoFromContext(
    ByVal catalogContext As IntPtr, ByRef infoStruct As CATALOG_INFO,
    ByVal dwFlags As Int32) As Boolean
    End Function
End Class
