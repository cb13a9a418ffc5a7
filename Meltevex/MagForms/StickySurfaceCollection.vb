Imports System.Drawing
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections
Imports System.Windows.Forms

Namespace MagForms
    ''' <summary>
    ''' Represents a group of surfaces related via hooks or other
    ''' associations. The class also contains main functionality 
    ''' for adding, removing, and finding surfaces. All surfaces can 
    ''' be disposed at once (closed at once) by calling the Dispose
    ''' method.
    ''' </summary>
    Public NotInheritable Class StickySurfaceCollection
        Inherits CollectionBase
        Implements IDisposable

        ''' <summary>
        ''' removeSurf is False after a surface is added and True before it is removed. Handlers
        ''' register or clean up hooks.
        ''' </summary>
        Friend Delegate Sub SurfaceChangedHandler(ByVal sf As StickySurface, ByVal removeSurf As Boolean)

        Friend Event SurfaceCollectionChanged As SurfaceChangedHandler
        Private _deskSurf As StickySurface
        Private _disposed As Boolean
        Private _serializer As XmlSerializer

        '//////////////////////////////////////////////////////////////
        'iCS Item Property
        '\\\\\\\\\\\\\\\\\\

        ''' <summary>
        ''' Represents the instance of a StickySurface at 
        ''' the requested index. 
        ''' </summary>
        ''' <value>The surface at the requested index.</value>
        Public Default ReadOnly Property Item(ByVal index As Integer) As StickySurface
            Get
                ' Index 0 is always the screen surface added by the constructor.
                Return CType(List(index), StickySurface)
            End Get
        End Property

        '//////////////////////////////////////////////////////////////
        'iCS Item Property
        '\\\\\\\\\\\\\\\\\\

        ''' <summary>
        ''' Represents the instance of the StickySuface that has the 
        ''' corresponding windows form.
        ''' </summary>
        ''' <value>The requested surface. Null if not found.</value>
        Public Default ReadOnly Property Item(ByVal windowsForm As Form) As StickySurface
            Get
                Dim s As StickySurface, e As IEnumerator

                'iCS null value check
                If windowsForm Is Nothing Then Throw New ArgumentNullException

                e = List.GetEnumerator
                While e.MoveNext
                    s = CType(e.Current, StickySurface)

                    If s.WrappedForm Is windowsForm Then Return s
                End While

                Return Nothing
            End Get
        End Property

#Region "Constructors"

        '//////////////////////////////////////////////////////////////
        'iCS Constructors
        '\\\\\\\\\\\\\\\\\\

        Public Sub New()
            ' The screen surface must stay at index 0. OnRemove refuses that index, and
            ' SetProfileLayout uses List(0) as the target of screen hooks.
            'iCS always add the desktop surface first
            List.Add(New StickySurface(Me, True, Nothing))

            'iCS initialize the serializer
            _serializer = New XmlSerializer(GetType(StickyProfile))
        End Sub

#End Region

        '//////////////////////////////////////////////////////////////
        'iCS Add and Remove methods
        '\\\\\\\\\\\\\\\\\\\\\\\\\\\

        ''' <summary>
        ''' Creates a StickySurface object that wraps the windows form 
        ''' and adds the StickySurface object to the collection.
        ''' </summary>
        ''' <param name="formToWrap">The form to add functionality to.</param>
        ''' <returns>The StickySurface object.</returns>
        ''' <remarks>The windows form does not have to be modified to have
        ''' the new functionality. Instead, when a new instance of the StickySurface
        ''' class is found to wrap the form in the collection, it automatically
        ''' adds the new functionality.</remarks>
        ''' <exception cref="ArgumentNullException">The specified window form
        ''' is null.</exception>
        ''' <exception cref="ArgumentException">The specified window form 
        ''' has already been added to the collection.</exception>
        Public Function Add(ByVal formToWrap As Form) As StickySurface
            'iCS null value check
            If formToWrap Is Nothing Then Throw New ArgumentNullException

            'iCS verify that the form hasn't already been wrapped
            If Contains(formToWrap) Then Throw New _
               ArgumentException("The passed in form has already been wrapped and added to the collection.")

            ' Duplicates are found by reference comparison of the wrapped form.
            Dim sf As StickySurface = New StickySurface(Me, False, formToWrap)

            'iCS add the form to the collection
            List.Add(sf)

            'iCS the second surface added automatically becomes the master
            If List.Count = 2 Then
                ' A count of 2 means this is the first form after the screen surface. Only that
                ' form becomes master automatically.
                sf.IsMasterSurface = True

            End If

            'iCS raise collection event to ask for hook registration
            RaiseEvent SurfaceCollectionChanged(sf, False)

            Return sf
        End Function

        ''' <summary>
        ''' Determines whether a surface already exists in the collection
        ''' or not.
        ''' </summary>
        ''' <param name="windowsForm">The form already added to the collection.</param>
        ''' <returns>True if the wrapped windows form is found in the collection.
        ''' Otherwise, returns false.</returns>
        ''' <exception cref="ArgumentNullException">The specified window form
        ''' is null.</exception>
        Public Function Contains(ByVal windowsForm As Form) As Boolean
            'iCS null value check
            If windowsForm Is Nothing Then Throw New ArgumentNullException

            Dim sf As StickySurface, e As IEnumerator

            e = List.GetEnumerator
            While e.MoveNext
                sf = CType(e.Current, StickySurface)

                If sf.WrappedForm Is windowsForm Then Return True
            End While

            Return False
        End Function

        ''' <summary>
        ''' Determines whether a surface already exists in the collection
        ''' or not.
        ''' </summary>
        ''' <param name="stickySurf">The surface already added to the collection.</param>
        ''' <returns>True if the requested surface is found in the collection.
        ''' Otherwise, returns false.</returns>
        Public Function Contains(ByVal stickySurf As StickySurface) As Boolean
            ' Uses List.Contains, which compares with StickySurface.Equals.
            Return List.Contains(stickySurf)
        End Function

        ''' <summary>
        ''' Removes the surface from the collection.
        ''' </summary>
        ''' <param name="stickySurf">The surface that contains the form
        ''' to remove.</param>
        ''' <remarks>If the underlying windows form has been removed
        ''' using the Form.Close() method, then calling the Remove method
        ''' on the surface is not necessary. It will automatically be 
        ''' removed from the collection.</remarks>
        ''' <exception cref="ArgumentNullException">The specified surface
        ''' is null.</exception>
        ''' <exception cref="ArgumentException">The surface specified is
        ''' the screen surface.</exception>
        Public Sub Remove(ByVal stickySurf As StickySurface)
            'iCS null value check
            If stickySurf Is Nothing Then Throw New ArgumentNullException

            ' The screen surface has no form, so this guard and OnRemove are what keep index 0 in
            ' place.
            If stickySurf.IsScreenSurface Then Throw New _
               ArgumentException("The Screen Surface cannot be manually removed.")

            'iCS first raise the event to indicate to the master 
            'iCS surface the need to clean up
            ' Raised before Dispose so handlers still see a live surface. List.Remove then runs
            ' OnRemove, which raises the event and calls Dispose again, so both must tolerate a
            ' second call. Any exception goes on to the caller, and the surface then stays in the
            ' list.
            RaiseEvent SurfaceCollectionChanged(stickySurf, True)

            'iCS dispose the surface
            stickySurf.Dispose()

            'iCS remove the windows form
            List.Remove(stickySurf)
        End Sub

        ''' <summary>
        ''' Removes the surface from the collection.
        ''' </summary>
        ''' <param name="windowsForm">The form to remove.</param>
        ''' <remarks>If the underlying windows form has been removed
        ''' using the Form.Close() method, then calling the Remove method
        ''' on the surface is not necessary. It will automatically be 
        ''' removed from the collection.</remarks>
        ''' <exception cref="ArgumentNullException">The specified form
        ''' is null.</exception>
        Public Sub Remove(ByVal windowsForm As Form)
            'iCS null value check
            If windowsForm Is Nothing Then Throw New ArgumentNullException

            Dim sf As StickySurface, e As IEnumerator

            e = List.GetEnumerator
            While e.MoveNext
                sf = CType(e.Current, StickySurface)

                If sf.WrappedForm Is windowsForm Then
                    ' Exit is required: removing changes the list, and the enumerator would throw
                    ' on the next MoveNext.
                    Remove(sf)
                    Exit Sub
                End If
            End While
        End Sub

        '//////////////////////////////////////////////////////////////
        'iCS Function that will save profiles
        '\\\\\\\\

        ''' <summary>
        ''' Saves a profile in the collection to the specified location.
        ''' </summary>
        ''' <returns>The profile object that contains the saved information.</returns>
        ''' <param name="filename">The path including filename to store 
        ''' the serialized object.</param>
        ''' <exception cref="ArgumentNullException">The specified filename 
        ''' is null.</exception>
        ''' <remarks>The main screen surface is omitted from profiles.
        ''' </remarks>
        Public Function SaveProfile(ByVal filename As String) As StickyProfile
            Dim profile As New StickyProfile
            SaveProfile(filename, profile)
            Return profile
        End Function

        '//////////////////////////////////////////////////////////////
        'iCS Friend version of Save; can set profile
        '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\

        Friend Sub SaveProfile(ByVal filename As String, ByVal profile As StickyProfile)
            Dim e As IEnumerator, xHookEnum As IEnumerator, yHookEnum As IEnumerator
            Dim savedEnum As IEnumerator

            '///////////////////////////////////////
            'iCS ensure that file name is not mistyped
            '\\\\\\\

            If filename = "" Then Throw New ArgumentNullException

            ' Applies only locally. The caller's reference is ByVal and does not change.
            If profile Is Nothing Then profile = New StickyProfile

            'iCS save each surface
            Dim sf As StickySurface, h As StickyHook, subProfile As StickyProfile.ProfileHook

            e = List.GetEnumerator
            While e.MoveNext
                sf = CType(e.Current, StickySurface)

                ' The screen surface is not saved, so a profile's surface count excludes it.
                If Not sf.IsScreenSurface Then
                    '///////////////////////////////////////
                    'iCS set properties for the current surface
                    '\\\\\\

                    Dim surface As New StickyProfile.ProfileSurface

                    With surface
                        .UserKey = sf.UserKey
                        .IsMaster = sf.IsMasterSurface
                        .IsSticky = sf.IsSticky
                        .Bounds = sf(Nothing)
                        .AppBarEnabled = sf.AppBar.Enabled
                        ' DockEdges is stored as its Integer value.
                        .AppBarDockStyle = sf.AppBar.Dock
                        .RollupState = sf.Rollup.State
                        .AppBarDockedSize = sf.AppBar.DockedSize
                        .AllowFastMovement = sf.FastMovement
                        .RestrictMovement = sf.RestrictMovement
                        .AppBarAutoResetAH = sf.AppBar.AutoResetAutoHide
                        .AppBarShowInTB = sf.AppBar.ShowInTaskBar
                        .AppBarAutoHide = sf.AppBar.AutoHide
                        .AppBarSizable = sf.AppBar.Sizable
                        .AppBarStayOnTop = sf.AppBar.StayOnTop
                        .RollupSizeMode = sf.Rollup.SizeMode
                        ' RollupSize is not written here, so it stays empty in saved profiles.
                        .RollupShowCB = sf.Rollup.CustomButton

                    End With

                    profile.Surfaces.Add(surface)

                End If
            End While
            '///////////////////////////////////////

            'iCS save each surface's hooks
            e = List.GetEnumerator
            While e.MoveNext
                sf = CType(e.Current, StickySurface)

                ' Both hook lists are handled the same way. An entry is written once per link,
                ' whichever side is reached first.
                If Not sf.IsScreenSurface Then
                    'iCS adds left's local hooks
                    xHookEnum = sf.XHooks.GetEnumerator
                    While xHookEnum.MoveNext
                        h = CType(xHookEnum.Current, StickyHook)

                        Dim alreadySaved As Boolean = False
                        savedEnum = profile.Hooks.GetEnumerator
                        While savedEnum.MoveNext

                            subProfile = CType(savedEnum.Current, StickyProfile.ProfileHook)

                            ' A hook A to B of type T is the same link as B to A of FlipHook(T).
                            ' If B's side is already saved, with local key B, remote key A and
                            ' the flipped type, this one is skipped. The match checks both keys
                            ' and the type.
                            If sf.UserKey = subProfile.RemoteSurfaceKey AndAlso _
                               h.TargetSurface.UserKey = subProfile.LocalSurfaceKey AndAlso _
                               StickyHook.FlipHook(h.Type) = subProfile.HookType Then

                                'iCS going to duplicate -- cancel out this entry
                                alreadySaved = True
                                Exit While
                            End If
                        End While

                        If Not alreadySaved Then
                            subProfile = New StickyProfile.ProfileHook

                            With subProfile

                                .HookType = h.Type
                                .LocalSurfaceKey = sf.UserKey
                                If Not h.TargetSurface.IsScreenSurface Then
                                    .RemoteSurfaceKey = h.TargetSurface.UserKey
                                Else
                                    ' An empty key marks the screen as target. SetProfileLayout
                                    ' maps it back to List(0).
                                    .RemoteSurfaceKey = ""
                                End If

                            End With

                            'iCS add the hook to the profile hooks list
                            profile.Hooks.Add(subProfile)
                        End If
                    End While

                    'iCS adds left's remote hooks
                    yHookEnum = sf.YHooks.GetEnumerator
                    While yHookEnum.MoveNext
                        h = CType(yHookEnum.Current, StickyHook)

                        '///////////////////////////////////////
                        'iCS  verify that we aren't considering this
                        'iCS same hook twice if the hook is both
                        'iCS master and child. We also want to
                        'iCS exclude if already recorded from local
                        '\\\\\
                        Dim alreadySaved As Boolean = False

                        savedEnum = profile.Hooks.GetEnumerator
                        While savedEnum.MoveNext

                            subProfile = CType(savedEnum.Current, StickyProfile.ProfileHook)

                            If sf.UserKey = subProfile.RemoteSurfaceKey AndAlso _
                               h.TargetSurface.UserKey = subProfile.LocalSurfaceKey AndAlso _
                               StickyHook.FlipHook(h.Type) = subProfile.HookType Then

                                'iCS going to duplicate -- cancel out this entry
                                alreadySaved = True
                                Exit While
                            End If
                        End While

                        If Not alreadySaved Then
                            subProfile = New StickyProfile.ProfileHook

                            With subProfile

                                .HookType = h.Type
                                .LocalSurfaceKey = sf.UserKey
                                If Not h.TargetSurface.IsScreenSurface Then
                                    .RemoteSurfaceKey = h.TargetSurface.UserKey
                                Else
                                    .RemoteSurfaceKey = ""
                                End If

                            End With

                            'iCS add the hook to the profile hooks list
                            profile.Hooks.Add(subProfile)
                        End If
                    End While
                End If
            End While

            ' FileMode.Create overwrites an existing file. The file is closed even when Serialize
            ' throws.
            Using file As New FileStream(filename, FileMode.Create)

                'iCS save the data
                _serializer = New XmlSerializer(GetType(StickyProfile))
                _serializer.Serialize(file, profile)
            End Using
        End Sub

        '//////////////////////////////////////////////////////////////
        'iCS Loaders
        '\\\\\\\\\\\\

        ''' <summary>
        ''' Loads a profile saved at the location specified.
        ''' </summary>
        ''' <param name="filename">The path and name of the file to load.</param>
        ''' <returns>The profile object that information was loaded to.</returns>
        ''' <exception cref="ArgumentNullException">The filename is null.</exception>
        ''' <remarks>This method does not set the layout after the profile is
        ''' loaded.</remarks>
        Public Function LoadProfile(ByVal filename As String) As StickyProfile
            '///////////////////////////////////////
            'iCS ensure that profile is not empty
            '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\
            If filename = "" Then Throw New ArgumentNullException

            ' FileMode.Open throws if the file does not exist. The file is closed even when
            ' Deserialize throws.
            Using file As New FileStream(filename, FileMode.Open)

                ' Assigning to the function name sets the return value. The layout is not applied
                ' here.
                LoadProfile = CType( _
                   _serializer.Deserialize(file), StickyProfile)
            End Using
        End Function

        '//////////////////////////////////////////////////////////////
        'iCS Layout Setters
        '\\\\\\\\\\\\\\\\\\\\\\\\

        ''' <summary>
        ''' Sets the layout of the current collection of surfaces to 
        ''' that specified in the profile.
        ''' </summary>
        ''' <param name="profile">The profile object that holds the layout.</param>
        ''' <remarks>After a profile is loaded, it can be used to save the
        ''' layout from the collection that has the current surface layout
        ''' to that specified in the profile. This allows several surface
        ''' layouts to be used, even if the layout is changed using the
        ''' UI or programmatically.</remarks>
        Public Sub SetProfileLayout(ByVal profile As StickyProfile)
            Dim e As IEnumerator, profEnum As IEnumerator, hookEnum As IEnumerator

            '///////////////////////////////////////
            'iCS  ensure that we have ENOUGH surfaces
            '\\\\\\\\\\\
            If List.Count > profile.Surfaces.Count Then

                '///////////////////////////////////////
                'iCS Step One: Ensure each loaded, non-master
                'iCS surface has an ProfileSurface
                '\\\\\\\\\\\\

                Dim unmatched As New ArrayList
                ' Add throws ArgumentException if two profile entries share a UserKey.
                Dim surfacesByKey As New Hashtable

                Dim surf As StickySurface, ps As StickyProfile.ProfileSurface
                Dim found As Boolean

                e = List.GetEnumerator
                While e.MoveNext
                    surf = CType(e.Current, StickySurface)

                    If Not surf.IsScreenSurface Then
                        found = False

                        'iCS we need to find its corresponding stickysurface
                        'iCS and set the ps matching userKey property
                        profEnum = profile.Surfaces.GetEnumerator

                        While profEnum.MoveNext
                            ps = CType(profEnum.Current, StickyProfile.ProfileSurface)

                            ' Requiring ps.Surface Nothing keeps one entry from taking two
                            ' surfaces. Every entry must start with Surface Nothing, which step
                            ' four restores.
                            If ps.UserKey = surf.UserKey AndAlso ps.Surface Is Nothing Then
                                ps.Surface = surf
                                found = True
                                Exit While
                            End If
                        End While

                        'iCS we found a surface that doesn't have a corresponding ps
                        'iCS so add it to the FIFO list
                        If Not (found) Then unmatched.Add(surf)

                    End If
                End While

                '///////////////////////////////////////
                'iCS Step Two: Establish each ProfileSurface's
                'iCS surface properties
                '\\\\\\\\\\\\\\\\

                Dim hook As StickyProfile.ProfileHook

                profEnum = profile.Surfaces.GetEnumerator
                While profEnum.MoveNext
                    ps = CType(profEnum.Current, StickyProfile.ProfileSurface)
                    With ps

                        If .Surface Is Nothing Then
                            'iCS this surface doesn't exist
                            ' so assign it the first surface with no match
                            .Surface = CType(unmatched(0), StickySurface)

                            ' The surface takes the profile's key, so hook lookups and later saves
                            ' use it.
                            .Surface.UserKey = .UserKey
                            unmatched.RemoveAt(0)
                        End If

                        With .Surface
                            'iCS only members of main group when rolling up and unrolling
                            If .AppBar.Dock <> AppBarSurface.DockEdges.Float OrElse _
                               .Rollup.State <> RollupSupport.RollupStates.UnrolledState Then

                                .AppBar.Dock = AppBarSurface.DockEdges.Float
                                .Rollup.State = RollupSupport.RollupStates.UnrolledState


                                Application.DoEvents()

                            End If

                            ' Existing hooks are dropped so that step three rebuilds them from the
                            ' profile only.
                            .DetachAllHooks(True)

                            .AppBar.DockedSize = ps.AppBarDockedSize

                            'iCS ensure that movement based on docking style by the obj or based on
                            'iCS previous location when both the obj has been rolled down and up
                            If ps.RollupSize.Width <> 0 Then
                                .Rollup.Size = ps.RollupSize
                            End If

                            'unrolled, non-docked
                            If ps.AppBarDockStyle = -1 AndAlso _
                               ps.RollupState = 0 Then
                                ' Only an unrolled, undocked surface gets its full saved bounds. A
                                ' rolled-up one gets only its location.
                                .WrappedForm.Bounds = ps.Bounds
                                'rolled-up
                            ElseIf ps.RollupState = 1 Then
                                .WrappedForm.Location = ps.Bounds.Location
                            End If

                            If ps.AppBarDockStyle <> -1 Then
                                'docked
                                .AppBar.DoDocking(ps.Bounds, False, Nothing)
                            End If
                            ' State is applied after position and docking, so rolling works from
                            ' the restored place.
                            .Rollup.State = ps.RollupState

                            .AppBar.Enabled = ps.AppBarEnabled
                            ' The stored Integer is converted back to DockEdges.
                            .AppBar.Dock = ps.AppBarDockStyle
                            .IsMasterSurface = ps.IsMaster
                            .IsSticky = ps.IsSticky
                            .FastMovement = ps.AllowFastMovement
                            .RestrictMovement = ps.RestrictMovement

                            .AppBar.AutoResetAutoHide = ps.AppBarAutoResetAH
                            .AppBar.ShowInTaskBar = ps.AppBarShowInTB
                            .AppBar.AutoHide = ps.AppBarAutoHide
                            .AppBar.Sizable = ps.AppBarSizable
                            .AppBar.StayOnTop = ps.AppBarStayOnTop

                            .Rollup.SizeMode = ps.RollupSizeMode
                            .Rollup.CustomButton = ps.RollupShowCB

                        End With

                        'iCS set used keys to UserKey values already set
                        surfacesByKey.Add(ps.UserKey, ps.Surface)

                        ' Lets each surface's changes be processed before the next entry.
                        Application.DoEvents()
                    End With

                End While

                '///////////////////////////////////////
                'iCS Step Three: Add all hooks to tables and registers
                '\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\

                Dim sh As StickyHook
                Dim localSurf, remoteSurf As StickySurface
                Dim oppositeHook As StickyHook

                hookEnum = profile.Hooks.GetEnumerator
                While hookEnum.MoveNext
                    hook = CType(hookEnum.Current, StickyProfile.ProfileHook)

                    'iCS get and populate the properties of the hook
                    localSurf = CType(surfacesByKey(hook.LocalSurfaceKey), StickySurface)

                    If hook.RemoteSurfaceKey = "" Then
                        'iCS if no remote surface, target screen
                        remoteSurf = CType(List(0), StickySurface)
                    Else
                        remoteSurf = CType(surfacesByKey(hook.RemoteSurfaceKey), StickySurface)
                    End If

                    sh = New StickyHook
                    With sh
                        .Registered = True
                        .TargetSurface = remoteSurf

                        .Type = hook.HookType

                        'iCS we need to find its level to show and set the hook to the pos
                        If StickyHook.IsXBased(.Type) Then
                            ' Computed from bounds after step two, with the target's bounds taken
                            ' by indexing it with the local surface.
                            .HookX = StickyHook.GetPos(.Type, localSurf(Nothing), remoteSurf(localSurf))
                        Else
                            .HookY = StickyHook.GetPos(.Type, localSurf(Nothing), remoteSurf(localSurf))
                        End If
                    End With

                    'iCS we also need to setup its opposite pairing
                    oppositeHook = sh.FlipHook(localSurf, remoteSurf)
                    oppositeHook.Registered = True

                    'iCS determine if to remove the arraystack nodes
                    '   this is based on whether the hooks are in the correct pos
                    If sh.IsXBased() Then
                        ' The hook is kept only if the surface really sits at the joined position.
                        ' Example: RightLeftHook, target Left 500, local width 200 is kept only at
                        ' X 300. Otherwise neither side gets the hook.
                        If localSurf(Nothing).Location.X = sh.GetPos(localSurf) Then
                            localSurf.XHooks.Add(sh)

                            'iCS also remove from list
                            localSurf.XCandidates.Remove(sh.TargetSurface)

                            ' The screen surface never gets the reverse hook.
                            If Not remoteSurf.IsScreenSurface Then
                                remoteSurf.XHooks.Add(oppositeHook)

                                'iCS also remove from list
                                remoteSurf.XCandidates.Remove(oppositeHook.TargetSurface)
                            End If
                        End If
                    Else
                        If localSurf(Nothing).Location.Y = sh.GetPos(localSurf) Then
                            localSurf.YHooks.Add(sh)

                            'iCS also remove from list
                            localSurf.YCandidates.Remove(sh.TargetSurface)

                            If Not remoteSurf.IsScreenSurface Then
                                remoteSurf.YHooks.Add(oppositeHook)

                                'iCS also remove from list
                                remoteSurf.YCandidates.Remove(oppositeHook.TargetSurface)
                            End If
                        End If
                    End If
                End While

                '///////////////////////////////////////
                'iCS Step Four: ensure that all non-master
                'iCS items have their default hooks
                '\\

                profEnum = profile.Surfaces.GetEnumerator
                While profEnum.MoveNext
                    ps = CType(profEnum.Current, StickyProfile.ProfileSurface)
                    ' Master surfaces are left without default hooks.
                    If Not ps.Surface.IsMasterSurface Then
                        ps.Surface.EnsureDefaultHooks()
                    End If

                    ps.Surface.RaisePropertiesChanged()
                    ps.Surface.UpdateScreenArea(ps.Surface.WrappedForm.Bounds, False, Nothing)
                    ' Cleared so the same profile object can be applied again; step one depends on
                    ' Nothing.
                    ps.Surface = Nothing
                End While

                'iCS clean up data
                unmatched.Clear()
                surfacesByKey.Clear()

            Else
                'iCS Show an error message
                Throw New Exception("Not enough surfaces have been " & _
                   "loaded to use this profile. You need to load " & _
                   profile.Surfaces.Count - (List.Count - 1) & _
                   " more surface(s).")
            End If
        End Sub

        ''' <summary>
        ''' Sets the layout of the current collection of surfaces to 
        ''' that specified in the profile.
        ''' </summary>
        ''' <param name="filename">The name of the file containing the profile.</param>
        ''' <returns>The profile object that information was loaded to.</returns>
        ''' <exception cref="ArgumentNullException">The filename is null.</exception>
        ''' <remarks>After a profile is loaded, it can be used to save the
        ''' layout from the collection that has the current surface layout
        ''' to that specified in the profile. This allows several surface
        ''' layouts to be used, even if the layout is changed using the
        ''' UI or programmatically.</remarks>
        Public Function SetProfileLayout(ByVal filename As String) As StickyProfile
            Dim profile As StickyProfile
            profile = LoadProfile(filename)
            ' Any load error comes out of LoadProfile before the layout is touched.
            SetProfileLayout(profile)
            Return profile
        End Function

#Region " IDisposable Support "

        Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
            ' An exception here cancels the removal, so RemoveAt(0) also fails. List.Clear goes
            ' through OnClear instead and does not reach this guard.
            If index = 0 Then Throw New _
               IndexOutOfRangeException("The Screen Surface cannot be manually removed.")

            'iCS first raise the event to clean up the surface
            RaiseEvent SurfaceCollectionChanged(CType(value, StickySurface), True)

            'iCS release all sub-objects and call the dispose method
            CType(value, IDisposable).Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If Not (_disposed) Then
                    'iCS dispose each surface
                    Dim e As IEnumerator, sfe As StickySurface

                    ' Set before the loop, so a Dispose call made while surfaces are being
                    ' disposed does nothing.
                    _disposed = True
                    e = List.GetEnumerator

                    While e.MoveNext
                        sfe = CType(e.Current, StickySurface)

                        ' One surface failing to dispose does not stop the others.
                        Try
                            'iCS dispose the surface
                            sfe.Dispose()

                        Catch e2 As Exception
                        End Try
                    End While

                    'iCS remove all forms
                    List.Clear()

                End If

            Catch ex As Exception

            End Try
        End Sub

#End Region

    End Class
End Namespace
