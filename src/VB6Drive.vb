' Wraps a DriveInfo built from a drive name and exposes it through the Scripting.Drive members.
' Most properties forward straight to the DriveInfo. DriveType translates the framework
' enumeration into the Scripting constants. Path shortens the name to a letter-and-colon form, and
' ToString and SerialNumber both reuse it. RootFolder is built from the drive name on first use
' and then cached, so repeated reads return the same VB6Folder instance.
Imports System.IO

''' <summary>
''' Provides a VB6 compatible Drive object.
''' </summary>
<VB6Object("Scripting.Drive", DefaultMember:="Path")>
Public Class VB6Drive
    Private m_DriveInfo As DriveInfo
    Private m_RootFolder As VB6Folder

    ''' <summary>
    ''' AvailableFreeSpace honours per-user disk quotas, so it can be smaller than FreeSpace, which
    ''' reads TotalFreeSpace.
    ''' </summary>
    Public ReadOnly Property AvailableSpace As Long
        Get
            Return m_DriveInfo.AvailableFreeSpace
        End Get
    End Property
    Public ReadOnly Property DriveLetter As String
        Get
            ' Takes the first character of the name, so "d:\" gives "D"; a name without a letter,
            ' such as "/", yields that first character as it is.
            Return m_DriveInfo.Name.Substring(0, 1).ToUpper
        End Get
    End Property
    Public ReadOnly Property DriveType As Scripting.DriveTypeConst
        Get
            Const DRIVE_UNKNOWN As Scripting.DriveTypeConst = Scripting.DriveTypeConst.UnknownType

            ' NoRootDirectory and any value not listed both fall back to UnknownType, so unmounted
            ' and unrecognised drives report the same constant.
            Select Case m_DriveInfo.DriveType
                Case IO.DriveType.NoRootDirectory
                    DriveType = DRIVE_UNKNOWN
                Case IO.DriveType.Removable
                    DriveType = Scripting.DriveTypeConst.Removable
                Case IO.DriveType.Fixed
                    DriveType = Scripting.DriveTypeConst.Fixed
                Case IO.DriveType.Network
                    DriveType = Scripting.DriveTypeConst.Remote
                Case IO.DriveType.CDRom
                    DriveType = Scripting.DriveTypeConst.CDRom
                Case IO.DriveType.Ram
                    DriveType = Scripting.DriveTypeConst.RamDisk
                Case Else
                    DriveType = DRIVE_UNKNOWN
            End Select

        End Get
    End Property
    Public ReadOnly Property FileSystem As String
        Get
            Return m_DriveInfo.DriveFormat
        End Get
    End Property
    Public ReadOnly Property FreeSpace As Long
        Get
            Return m_DriveInfo.TotalFreeSpace
        End Get
    End Property
    Public ReadOnly Property IsReady As Boolean
        Get
            Return m_DriveInfo.IsReady
        End Get
    End Property
    Public ReadOnly Property Path As String
        Get
            ' A drive name "c:\" gives "C:", and a mount point such as "/" is its own path. This
            ' is also the default member and the ToString result.
            Path = If(m_DriveInfo.Name Like "?:*", m_DriveInfo.Name.Substring(0, 2).ToUpper, m_DriveInfo.Name)
        End Get
    End Property
    Public ReadOnly Property RootFolder As VB6Folder
        Get
            ' Built on first access and kept, so later reads share one VB6Folder.
            If m_RootFolder Is Nothing Then m_RootFolder = New VB6Folder(m_DriveInfo.Name)
            RootFolder = m_RootFolder
        End Get
    End Property
    Public ReadOnly Property SerialNumber As Integer
        Get
            ' Passes the shortened Path, e.g. "C:", rather than the raw drive name.
            Return APIWrappers.GetSerialNumber(Path)
        End Get
    End Property
    <VB6Annotation(WarningID:=VB6WarningID.FileSystemObject_ShareName)>
    <Obsolete("ShareName property isn't supported. This replacement property always returns an empty string.")>
    Public ReadOnly Property ShareName As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property TotalSize As Long
        Get
            Return m_DriveInfo.TotalSize
        End Get
    End Property
    Public ReadOnly Property VolumeName As String
        Get
            Return m_DriveInfo.VolumeLabel
        End Get
    End Property

    Friend Sub New(driveLetter As String)
        ' DriveInfo properties query the drive when they are read, so values such as FreeSpace
        ' reflect the moment of access rather than construction.
        m_DriveInfo = New IO.DriveInfo(driveLetter)
    End Sub
    Public Shared Widening Operator CType(ByVal var As VB6Variant) As VB6Drive
        Return VB6Variant.ConvertToType(Of VB6Drive)(var)
    End Operator
    Public Shared Widening Operator CType(ByVal obj As VB6Drive) As VB6Variant
        Return VB6Variant.ConvertFromType(Of VB6Drive)(obj)
    End Operator
    Public Overrides Function ToString() As String
        Return Path
    End Function

End Class
