Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Collections
Imports System.Windows.Forms

Namespace MagForms
    ''' <summary>
    ''' Represents a profile (saved or loaded) that stores
    ''' information about all the current surfaces and their
    ''' hooks.
    ''' </summary>
    Public NotInheritable Class StickyProfile
        ''' <summary>
        ''' Not written by SaveProfile and not read by SetProfileLayout in this code.
        ''' </summary>
        Public ScreenSize As Size               'not currently used

        ''' <summary>
        ''' The ArrayLists are untyped, so XmlArrayItem tells XmlSerializer which type to read each
        ''' element back as.
        ''' </summary>
        <XmlArrayAttribute, _
        XmlArrayItemAttribute(GetType(StickyProfile.ProfileSurface))> _
        Public Surfaces As New ArrayList
        <XmlArrayAttribute, _
        XmlArrayItemAttribute(GetType(StickyProfile.ProfileHook))> _
        Public Hooks As New ArrayList

        ''' <summary>
        ''' Represents information about the current
        ''' surface.
        ''' </summary>
        Public NotInheritable Class ProfileSurface
            ''' <summary>
            ''' Hooks refer to a surface only through this key, and on load live surfaces are
            ''' matched to entries by it.
            ''' </summary>
            Public UserKey As String
            Public Bounds As Rectangle
            Public IsMaster, IsSticky, AppBarEnabled As Boolean
            ''' <summary>
            ''' SetProfileLayout treats AppBarDockStyle -1 as not docked, and RollupState 0 as
            ''' unrolled and 1 as rolled up.
            ''' </summary>
            Public AppBarDockStyle, RollupState As Integer
            Public AppBarDockedSize, RollupSize As Size
            Public RestrictMovement, AllowFastMovement As Boolean
            Public AppBarAutoHide As Boolean
            Public AppBarAutoResetAH As Boolean
            Public AppBarShowInTB As Boolean
            Public AppBarSizable, AppBarStayOnTop As Boolean
            Public RollupSizeMode As Integer
            Public RollupShowCB As Boolean
            ''' <summary>
            ''' Set only while SetProfileLayout runs and reset to Nothing at its end. It is excluded
            ''' from XML.
            ''' </summary>
            <XmlIgnore()> Friend Surface As StickySurface
        End Class

        ''' <summary>
        ''' Represents a hook that is registered on a surface.
        ''' </summary>
        Public NotInheritable Class ProfileHook
            Public LocalSurfaceKey As String
            ''' <summary>
            ''' An empty key means the hook targets the screen surface.
            ''' </summary>
            Public RemoteSurfaceKey As String
            Public HookType As StickyHook.HookTypes
        End Class

    End Class
End Namespace
