Option Strict On
Option Explicit On
Option Infer Off

Namespace My

    '''<summary>
    '''MyWpfExtension module holds the property Application and the class
    '''availible as properties in any window.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension

        ''' <summary>
        ''' Holds the Computer object per thread. ThreadSafeObjectProvider keeps a separate instance
        ''' for each calling thread and creates it on that thread's first GetInstance call, so
        ''' nothing is built until My.Computer is first read.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)

        ''' <summary>
        ''' Uses the same per-thread, build-on-first-use storage for the User object behind My.User.
        ''' A User obtained on one thread is not the object another thread gets.
        ''' </summary>
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)

        ''' <summary>
        ''' Holds one MyWindows per thread, so the window slots below belong to the thread that
        ''' reads My.Windows. A window created through My.Windows on the UI thread is not found when
        ''' another thread reads the same property; that thread would build a second window of its
        ''' own.
        ''' </summary>
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

        ''' <summary>
        ''' Holds the per-thread Log object behind My.Log, built on first read like the providers
        ''' above.
        ''' </summary>
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        '''<summary>
        '''Returns the Application object for the VB "My" namespace.
        '''</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Application() As Application
            Get
                ' Casts the running WPF application object to this project's Application type;
                ' Option Strict On requires the explicit CType. When no application object exists
                ' yet, Application.Current is Nothing and so is the result. When the running
                ' application is of another type, the cast throws InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        '''<summary>
        '''Returns the Computer object
        '''</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' Returns the calling thread's Computer, building it on that thread's first call.
                Return s_Computer.GetInstance()
            End Get
        End Property

        '''<summary>
        '''Returns information about the current application.
        '''</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Uses the same per-thread lookup as Computer, against s_User.
                Return s_User.GetInstance()
            End Get
        End Property

        '''<summary>
        '''Returns the Log object
        '''</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' Uses the same per-thread lookup, against s_Log.
                Return s_Log.GetInstance()
            End Get
        End Property

        '''<summary>
        ''' Provides access to WPF windows added to this project.
        '''</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                ' Each read on a given thread returns the same MyWindows, so window instances
                ' stored in its fields persist between reads on that thread.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Keeps one default instance per window type. Each property below creates its window on
        ''' first read with the type's parameterless constructor, then returns that same window
        ''' until the property is set to Nothing. EditorBrowsable Never hides the class from
        ''' IntelliSense without affecting calls.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()>
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' ThreadStatic gives each thread its own table, so only constructions on the same
            ''' thread are seen. Keys are the window types currently inside their constructor;
            ''' values are always Nothing. The table stays Nothing until the thread's first window
            ''' creation.
            ''' </summary>
            <Global.System.ThreadStatic()>
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns instance unchanged when it is set, and otherwise a new T. The New constraint
            ''' allows the parameterless construction, and the Window constraint limits T to WPF
            ''' windows. Callers store the result back in their field, which is what makes it a
            ''' default instance.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    ' If T is already in the table, this call comes from T's own constructor
                    ' reading its My.Windows property. Creating another T would recurse without
                    ' end (getter, New T, getter, and so on), so the call fails at once with
                    ' InvalidOperationException.
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' This is the first window creation on this thread; from then on the table
                        ' is kept and reused.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If

                    ' Marks T as under construction before its constructor runs. The check above
                    ' guarantees the key is absent, so Add cannot throw for a duplicate key.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    ' A constructor that opens a different window type through My.Windows is
                    ' allowed, because only T itself is marked. An exception thrown by the
                    ' constructor reaches the caller without the Remove below running.
                    Dim newWindow As New T()
                    ' Unmarks T once construction completes, so after the property is reset to
                    ' Nothing, a later read on this thread can construct a fresh T.
                    s_WindowBeingCreated.Remove(GetType(T))
                    Return newWindow
                Else
                    ' An existing instance needs no construction and no table access, so repeated
                    ' reads only return the stored reference.
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Clears the caller's field through ByRef. The window itself is not closed: it stays
            ''' on screen until closed elsewhere, and the next property read builds a new one.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' The public parameterless constructor lets ThreadSafeObjectProvider create MyWindows
            ''' through its New constraint.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Sub New()
                MyBase.New
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString only defer to the base object. They are declared so
            ''' they can carry EditorBrowsable Never, which keeps them out of the member list shown
            ''' for My.Windows.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Friend Overloads Function [GetType]() As Global.System.Type
                ' This Friend overload shadows Object.GetType inside this assembly and always
                ' reports MyWindows; code outside the assembly reaches Object.GetType instead.
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Default AddEditFoodItem window. Reading it creates the window once per thread,
            ''' assigning Nothing drops it so the next read builds a new one, and any other value is
            ''' refused.
            ''' </summary>
            Public Property AddEditFoodItem() As AddEditFoodItem
                Get
                    ' Writes the result back so later reads return this same window rather than a
                    ' new one each time.
                    Me.m_AddEditFoodItem = Create__Instance__(Of AddEditFoodItem)(Me.m_AddEditFoodItem)
                    Return Me.m_AddEditFoodItem
                End Get
                Set(ByVal value As AddEditFoodItem)
                    ' Assigning the stored window itself, or Nothing when the field is already
                    ' Nothing, changes nothing and throws nothing.
                    If value IsNot Me.m_AddEditFoodItem Then
                        If value IsNot Nothing Then
                            ' Only Nothing is accepted as a new value. Any other window, even a
                            ' separately built AddEditFoodItem, raises ArgumentException and
                            ' leaves the field unchanged.
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' Clears the field only. The old window keeps running, but the property no
                        ' longer returns it.
                        Me.Dispose__Instance__(Of AddEditFoodItem)(Me.m_AddEditFoodItem)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Backing field for AddEditFoodItem. Because it is Public, writing it directly skips
            ''' the setter's Nothing-only rule, and reading it directly never creates the window.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_AddEditFoodItem As AddEditFoodItem

            ''' <summary>
            ''' Same pattern for AddRecipe2Journal. For example, after My.Windows.AddRecipe2Journal
            ''' = Nothing, the next read returns a newly built window even if the old one is still
            ''' open on screen.
            ''' </summary>
            Public Property AddRecipe2Journal() As AddRecipe2Journal
                Get
                    ' Returns the stored reference, so two reads in a row compare equal with Is.
                    Me.m_AddRecipe2Journal = Create__Instance__(Of AddRecipe2Journal)(Me.m_AddRecipe2Journal)
                    Return Me.m_AddRecipe2Journal
                End Get
                Set(ByVal value As AddRecipe2Journal)
                    If value IsNot Me.m_AddRecipe2Journal Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of AddRecipe2Journal)(Me.m_AddRecipe2Journal)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Reads Nothing until the property has been read once on this thread, because only the
            ''' getter creates the window.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_AddRecipe2Journal As AddRecipe2Journal

            ''' <summary>
            ''' Default Categories window. If Categories' constructor reads My.Windows.Categories,
            ''' the re-entry check throws InvalidOperationException instead of recursing.
            ''' </summary>
            Public Property Categories() As Categories
                Get
                    Me.m_Categories = Create__Instance__(Of Categories)(Me.m_Categories)
                    Return Me.m_Categories
                End Get
                Set(ByVal value As Categories)
                    ' The comparison uses IsNot, which tests object identity, so only the very
                    ' same object counts as unchanged. A second Categories instance is refused
                    ' even if it looks identical.
                    If value IsNot Me.m_Categories Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of Categories)(Me.m_Categories)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_Categories As Categories

            ''' <summary>
            ''' Default CategoryPrompt window, created on the first read and kept until the property
            ''' is set to Nothing.
            ''' </summary>
            Public Property CategoryPrompt() As CategoryPrompt
                Get
                    Me.m_CategoryPrompt = Create__Instance__(Of CategoryPrompt)(Me.m_CategoryPrompt)
                    Return Me.m_CategoryPrompt
                End Get
                Set(ByVal value As CategoryPrompt)
                    If value IsNot Me.m_CategoryPrompt Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' Dropping the reference does not close or dispose the CategoryPrompt that
                        ' was stored.
                        Me.Dispose__Instance__(Of CategoryPrompt)(Me.m_CategoryPrompt)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_CategoryPrompt As CategoryPrompt

            ''' <summary>
            ''' Conversions follows the same rules: the first read constructs, later reads return
            ''' the stored window, and only Nothing may be assigned.
            ''' </summary>
            Public Property Conversions() As Conversions
                Get
                    Me.m_Conversions = Create__Instance__(Of Conversions)(Me.m_Conversions)
                    Return Me.m_Conversions
                End Get
                Set(ByVal value As Conversions)
                    If value IsNot Me.m_Conversions Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of Conversions)(Me.m_Conversions)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_Conversions As Conversions

            ''' <summary>
            ''' DailySummaryReport default instance. Two reads on the same thread give one window,
            ''' while reads on two different threads give two windows.
            ''' </summary>
            Public Property DailySummaryReport() As DailySummaryReport
                Get
                    Me.m_DailySummaryReport = Create__Instance__(Of DailySummaryReport)(Me.m_DailySummaryReport)
                    Return Me.m_DailySummaryReport
                End Get
                Set(ByVal value As DailySummaryReport)
                    If value IsNot Me.m_DailySummaryReport Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' After this, the next read on this thread runs the DailySummaryReport
                        ' constructor again.
                        Me.Dispose__Instance__(Of DailySummaryReport)(Me.m_DailySummaryReport)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_DailySummaryReport As DailySummaryReport

            ''' <summary>
            ''' Default DateSelector window, with the same lifetime rules as the properties above.
            ''' </summary>
            Public Property DateSelector() As DateSelector
                Get
                    Me.m_DateSelector = Create__Instance__(Of DateSelector)(Me.m_DateSelector)
                    Return Me.m_DateSelector
                End Get
                Set(ByVal value As DateSelector)
                    If value IsNot Me.m_DateSelector Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of DateSelector)(Me.m_DateSelector)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_DateSelector As DateSelector

            ''' <summary>
            ''' Default DeleteFoods window. A read made while DeleteFoods itself is being
            ''' constructed on this thread throws instead of returning.
            ''' </summary>
            Public Property DeleteFoods() As DeleteFoods
                Get
                    Me.m_DeleteFoods = Create__Instance__(Of DeleteFoods)(Me.m_DeleteFoods)
                    Return Me.m_DeleteFoods
                End Get
                Set(ByVal value As DeleteFoods)
                    If value IsNot Me.m_DeleteFoods Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of DeleteFoods)(Me.m_DeleteFoods)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_DeleteFoods As DeleteFoods

            ''' <summary>
            ''' Default DeleteRecipes window, kept per thread in the field below.
            ''' </summary>
            Public Property DeleteRecipes() As DeleteRecipes
                Get
                    Me.m_DeleteRecipes = Create__Instance__(Of DeleteRecipes)(Me.m_DeleteRecipes)
                    Return Me.m_DeleteRecipes
                End Get
                Set(ByVal value As DeleteRecipes)
                    If value IsNot Me.m_DeleteRecipes Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of DeleteRecipes)(Me.m_DeleteRecipes)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_DeleteRecipes As DeleteRecipes

            ''' <summary>
            ''' Default EnterCode window. Passing Nothing to the setter is the only way through this
            ''' property to get a fresh instance.
            ''' </summary>
            Public Property EnterCode() As EnterCode
                Get
                    Me.m_EnterCode = Create__Instance__(Of EnterCode)(Me.m_EnterCode)
                    Return Me.m_EnterCode
                End Get
                Set(ByVal value As EnterCode)
                    If value IsNot Me.m_EnterCode Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of EnterCode)(Me.m_EnterCode)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_EnterCode As EnterCode

            ''' <summary>
            ''' Default EntryDetails window; the getter never returns Nothing, because it constructs
            ''' one whenever the field is empty.
            ''' </summary>
            Public Property EntryDetails() As EntryDetails
                Get
                    Me.m_EntryDetails = Create__Instance__(Of EntryDetails)(Me.m_EntryDetails)
                    Return Me.m_EntryDetails
                End Get
                Set(ByVal value As EntryDetails)
                    If value IsNot Me.m_EntryDetails Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of EntryDetails)(Me.m_EntryDetails)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_EntryDetails As EntryDetails

            ''' <summary>
            ''' Default FoodSearch window, built with its parameterless constructor on first read.
            ''' </summary>
            Public Property FoodSearch() As FoodSearch
                Get
                    Me.m_FoodSearch = Create__Instance__(Of FoodSearch)(Me.m_FoodSearch)
                    Return Me.m_FoodSearch
                End Get
                Set(ByVal value As FoodSearch)
                    If value IsNot Me.m_FoodSearch Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of FoodSearch)(Me.m_FoodSearch)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_FoodSearch As FoodSearch

            ''' <summary>
            ''' Default ImportDietPlan window; the setter throws ArgumentException for any
            ''' non-Nothing value other than the stored instance.
            ''' </summary>
            Public Property ImportDietPlan() As ImportDietPlan
                Get
                    Me.m_ImportDietPlan = Create__Instance__(Of ImportDietPlan)(Me.m_ImportDietPlan)
                    Return Me.m_ImportDietPlan
                End Get
                Set(ByVal value As ImportDietPlan)
                    If value IsNot Me.m_ImportDietPlan Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of ImportDietPlan)(Me.m_ImportDietPlan)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_ImportDietPlan As ImportDietPlan

            ''' <summary>
            ''' Default ImportFoods window, same pattern.
            ''' </summary>
            Public Property ImportFoods() As ImportFoods
                Get
                    Me.m_ImportFoods = Create__Instance__(Of ImportFoods)(Me.m_ImportFoods)
                    Return Me.m_ImportFoods
                End Get
                Set(ByVal value As ImportFoods)
                    If value IsNot Me.m_ImportFoods Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of ImportFoods)(Me.m_ImportFoods)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_ImportFoods As ImportFoods

            ''' <summary>
            ''' Default ImportRecipes window, same pattern.
            ''' </summary>
            Public Property ImportRecipes() As ImportRecipes
                Get
                    Me.m_ImportRecipes = Create__Instance__(Of ImportRecipes)(Me.m_ImportRecipes)
                    Return Me.m_ImportRecipes
                End Get
                Set(ByVal value As ImportRecipes)
                    If value IsNot Me.m_ImportRecipes Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of ImportRecipes)(Me.m_ImportRecipes)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_ImportRecipes As ImportRecipes

            ''' <summary>
            ''' Returns the instance stored here. That is the window the application shows at
            ''' startup only if that window was obtained through this property; a MainWindow built
            ''' with New elsewhere is a different object.
            ''' </summary>
            Public Property MainWindow() As MainWindow
                Get
                    Me.m_MainWindow = Create__Instance__(Of MainWindow)(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    If value IsNot Me.m_MainWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of MainWindow)(Me.m_MainWindow)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_MainWindow As MainWindow

            ''' <summary>
            ''' Default MealsRecipes window, created lazily and cached per thread.
            ''' </summary>
            Public Property MealsRecipes() As MealsRecipes
                Get
                    Me.m_MealsRecipes = Create__Instance__(Of MealsRecipes)(Me.m_MealsRecipes)
                    Return Me.m_MealsRecipes
                End Get
                Set(ByVal value As MealsRecipes)
                    If value IsNot Me.m_MealsRecipes Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of MealsRecipes)(Me.m_MealsRecipes)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_MealsRecipes As MealsRecipes

            ''' <summary>
            ''' Default NewPlanWizard window, same pattern.
            ''' </summary>
            Public Property NewPlanWizard() As NewPlanWizard
                Get
                    Me.m_NewPlanWizard = Create__Instance__(Of NewPlanWizard)(Me.m_NewPlanWizard)
                    Return Me.m_NewPlanWizard
                End Get
                Set(ByVal value As NewPlanWizard)
                    If value IsNot Me.m_NewPlanWizard Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of NewPlanWizard)(Me.m_NewPlanWizard)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_NewPlanWizard As NewPlanWizard

            ''' <summary>
            ''' Default Purchase window, same pattern.
            ''' </summary>
            Public Property Purchase() As Purchase
                Get
                    Me.m_Purchase = Create__Instance__(Of Purchase)(Me.m_Purchase)
                    Return Me.m_Purchase
                End Get
                Set(ByVal value As Purchase)
                    If value IsNot Me.m_Purchase Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of Purchase)(Me.m_Purchase)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_Purchase As Purchase

            ''' <summary>
            ''' Default RecipeReport window, same pattern.
            ''' </summary>
            Public Property RecipeReport() As RecipeReport
                Get
                    Me.m_RecipeReport = Create__Instance__(Of RecipeReport)(Me.m_RecipeReport)
                    Return Me.m_RecipeReport
                End Get
                Set(ByVal value As RecipeReport)
                    If value IsNot Me.m_RecipeReport Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of RecipeReport)(Me.m_RecipeReport)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_RecipeReport As RecipeReport

            ''' <summary>
            ''' SelectUOM sets UOM_ID to -1 only when it is constructed, and it closes itself on
            ''' Select and on Cancel. A WPF window cannot be shown again once closed, so this
            ''' property must be set to Nothing before it can return a showable SelectUOM whose
            ''' UOM_ID starts at -1 again.
            ''' </summary>
            Public Property SelectUOM() As SelectUOM
                Get
                    Me.m_SelectUOM = Create__Instance__(Of SelectUOM)(Me.m_SelectUOM)
                    Return Me.m_SelectUOM
                End Get
                Set(ByVal value As SelectUOM)
                    If value IsNot Me.m_SelectUOM Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' The dropped SelectUOM keeps its UOM_ID, Desc and Factor, still readable
                        ' from any reference the caller holds.
                        Me.Dispose__Instance__(Of SelectUOM)(Me.m_SelectUOM)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_SelectUOM As SelectUOM

            ''' <summary>
            ''' Default WeeklySummaryReport window. Each window type reached through My.Windows has
            ''' a property and field following this same pattern.
            ''' </summary>
            Public Property WeeklySummaryReport() As WeeklySummaryReport
                Get
                    Me.m_WeeklySummaryReport = Create__Instance__(Of WeeklySummaryReport)(Me.m_WeeklySummaryReport)
                    Return Me.m_WeeklySummaryReport
                End Get
                Set(ByVal value As WeeklySummaryReport)
                    If value IsNot Me.m_WeeklySummaryReport Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Of WeeklySummaryReport)(Me.m_WeeklySummaryReport)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Backing field for WeeklySummaryReport. Like the others it is Public, so direct
            ''' writes bypass the setter's rule.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
            Public m_WeeklySummaryReport As WeeklySummaryReport

        End Class

    End Module

End Namespace
