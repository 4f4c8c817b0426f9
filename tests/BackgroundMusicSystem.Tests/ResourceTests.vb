''' <summary>
''' On the database stand-in: some forms read the database as they are laid out.
''' </summary>
<Collection("Database")>
Public Class ResourceTests

    ''' <summary>
    ''' Matches static members whether public or not, so the reflection in ImagesLoadFromMyResources
    ''' and LanguagesStringsFormatAsTheCodeUsesThem finds the generated resource properties whatever
    ''' their access level.
    ''' </summary>
    Private Const AllStatic As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic

    ''' <summary>
    ''' The program's forms and controls whose designers read a .resx through
    ''' ComponentResourceManager.
    ''' </summary>
    Public Shared ReadOnly Iterator Property FormTypes As IEnumerable(Of Object())
        Get
            ' Each yielded array is one Theory case, and its single element binds to the formType
            ' parameter of FormIsBuiltFromItsResources.
            Yield New Object() {GetType(AsioMonitor)}
            Yield New Object() {GetType(frmChannels)}
            Yield New Object() {GetType(frmNewScheduleItem)}
            Yield New Object() {GetType(MassSoundcardChanger)}
            Yield New Object() {GetType(LoginForm)}
            Yield New Object() {GetType(AudioLibrary)}
            Yield New Object() {GetType(ExactManager)}
            Yield New Object() {GetType(MessageLibrary)}
            Yield New Object() {GetType(frmAudit)}
            Yield New Object() {GetType(frmSetTimeController)}
            Yield New Object() {GetType(WheelDesigner)}
            Yield New Object() {GetType(frmSettings)}
            Yield New Object() {GetType(frmOverridePlayer)}
            Yield New Object() {GetType(frmSetListEditor)}
            Yield New Object() {GetType(Zone_Player.ZonePlayer)}
            Yield New Object() {GetType(frmMDI)}
            Yield New Object() {GetType(NewUser)}
            Yield New Object() {GetType(ChangePassword)}
            Yield New Object() {GetType(ManageUsers)}
        End Get
    End Property

    ''' <summary>
    ''' InitializeComponent reads every resource the designer names; a missing .resources or entry
    ''' throws (MissingManifestResourceException) or leaves a Nothing the designer then uses.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(FormTypes))>
    Public Sub FormIsBuiltFromItsResources(formType As Type)
        ' Activator.CreateInstance runs the parameterless constructor, and the designer's
        ' InitializeComponent runs inside it, so any resource failure shows up here as an
        ' exception. The cast to Control lets Using dispose the form. NotNull is a formality; the
        ' real check is that construction does not throw.
        Using form As Windows.Forms.Control = CType(Activator.CreateInstance(formType), Windows.Forms.Control)
            Assert.NotNull(form)
        End Using
    End Sub

    <Fact>
    Public Sub LoginFormIsLaidOutWithMaskedPassword()
        ' The layout checks catch resources that load but place controls wrongly: the password box
        ' must sit below the user name, OK must sit below the password, and Cancel must lie inside
        ' the client area.
        Using form As New LoginForm
            Assert.Equal("Login", form.Text)
            Assert.Equal("*"c, form.PasswordTextBox.PasswordChar)
            Assert.True(form.PasswordTextBox.Top > form.UsernameTextBox.Bottom)
            Assert.True(form.OK.Top > form.PasswordTextBox.Bottom)
            Assert.True(form.ClientRectangle.Contains(form.Cancel.Bounds))
        End Using
    End Sub

    <Fact>
    Public Sub ImagesLoadFromMyResources()
        ' Only Bitmap properties are kept; other resource types are skipped. GetValue(Nothing)
        ' works because the properties are static.
        Dim images = GetType(Global.BackgroundMusicSystem.My.Resources.Resources).GetProperties(AllStatic) _
            .Where(Function(p) p.PropertyType Is GetType(Drawing.Bitmap))
        ' Stops the loop from passing with nothing to check if the filter matches no property.
        Assert.NotEmpty(images)
        For Each image In images
            ' Reading Width needs a decoded image. The property name is the failure message, so a
            ' broken resource is named.
            Assert.True(CType(image.GetValue(Nothing), Drawing.Bitmap).Width > 0, image.Name)
        Next
    End Sub

    <Fact>
    Public Sub LanguagesStringsFormatAsTheCodeUsesThem()
        ' {0} takes the count and {1} takes the folder.
        Assert.Equal("Finished importing 3 soundfiles from /music",
                     String.Format(Global.BackgroundMusicSystem.My.Resources.Languages.frmAudioLibrary_AddFolder_Finished_importing__0__soundfiles_from__1_, 3, "/music"))
        Assert.Equal("Connected to database: 127.0.0.1", String.Format(Global.BackgroundMusicSystem.My.Resources.Languages.frmMDI_tmrMemoryReduce_Tick_Connected_to_database___0_, "127.0.0.1"))
        ' frmMDI.FormatTimeSpan appends the units straight after the number.
        Assert.Equal("2 days, 1 hour", "2" & Global.BackgroundMusicSystem.My.Resources.Languages.frmMDI_FormatTimeSpan__days & ", 1" & Global.BackgroundMusicSystem.My.Resources.Languages.frmMDI_FormatTimeSpan__hour)

        ' Every string property of Languages is checked, whatever its name.
        Dim strings = GetType(Global.BackgroundMusicSystem.My.Resources.Languages).GetProperties(AllStatic).Where(Function(p) p.PropertyType Is GetType(String))
        Assert.NotEmpty(strings)
        For Each entry In strings
            ' Formatting with two arguments fills {0} and {1}. A placeholder of {2} or higher, or
            ' a lone brace, throws FormatException. An escaped "{{" becomes "{", which the
            ' DoesNotContain check below then catches.
            Dim formatted As String = String.Format(CStr(entry.GetValue(Nothing)), "a", "b")
            ' Also fails on entries that are empty or only whitespace; the entry name identifies
            ' which one.
            Assert.False(String.IsNullOrWhiteSpace(formatted), entry.Name)
            Assert.DoesNotContain("{", formatted)
        Next
    End Sub

End Class
