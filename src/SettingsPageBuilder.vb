''' <summary>
''' Assembles the program's six top-level pages from nested UI building blocks while reporting
''' startup progress to a splash form. BuildPages first calls StartupHelper.b and
''' Bootstrap.LoadState, then builds each ScanPage in turn. A page holds an array of RunnerItem
''' entries. Each entry wraps an ElementHost around an array of RunnableBase objects, which is
''' either one element or several ControlSection groups of controls produced by ControlFactory.a.
''' splash.Progress rises through 20, 40, 60, 80, 90, 95, 97 and 100 between the pages, so the bar
''' only moves forward, and the finished pages come back in a fixed order.
''' </summary>
Friend Module SettingsPageBuilder

    ''' <summary>
    ''' Builds every page eagerly in one call, so all elements and controls of all six pages exist
    ''' before it returns. The splash argument is used on the first statement, so passing Nothing
    ''' raises a NullReferenceException before any page is built. Each call creates new instances of
    ''' every element and tweak control, so calling it twice yields two independent page sets.
    ''' </summary>
    Public Function BuildPages(ByVal splash As SplashForm) As ScanPage()

        ' Each Progress assignment comes just before the next stretch of work, so the value stays
        ' on screen while that work runs. 20 covers the two calls below and the start page, 40
        ' covers the settings page, 80 the tweaks page, and so on. The steps are fixed numbers and
        ' are not computed from how many controls each page holds.
        splash.Progress = 20
        ' Called with False before the saved state is loaded. The same call is repeated below only
        ' when AppFlags.q is True, so in that case it runs twice during one BuildPages call.
        StartupHelper.b(False)

        ' Runs before any element is constructed, so whatever it loads is already in place when
        ' the constructors of the elements and tweak objects below execute. Moving it after page
        ' construction would change what those constructors can observe.
        Bootstrap.LoadState()
        ' The start page holds a single RunnerItem. Most RunnerItem calls in this method share one
        ' shape: an ElementHost, then a decoded string, then two labels, the second of which is
        ' sometimes an empty string, and finally a Boolean flag. Each translated label is the
        ' result of Localizator.SG.Tr applied to a decoded string and a number.
        Dim startPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 6), 1084),
                                      New RunnerItem() {
                                          New RunnerItem(New ElementHost(New RunnableBase() {New WelcomeElement()}),
                                                         StringDecoder.Decode("", 0),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 3), 1085),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 6), 1086), False)
                                      })
        ' 40 stays visible while the six elements of the settings page are constructed.
        splash.Progress = 40
        ' The settings page lists six single-element items. The ThemeElement, UpdateElement and
        ' ShortcutElement items pass an extra GetType argument right after the ElementHost, which
        ' selects a different RunnerItem overload than the other three use. The trailing Boolean
        ' is True only for the UpdateElement and ShortcutElement items.
        Dim settingsPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1081),
                                         New RunnerItem() {
                                             New RunnerItem(New ElementHost(New RunnableBase() {New InstallElement()}),
                                                            StringDecoder.Decode("", 7),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 8), 1087),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 7), 1088), False),
                                             New RunnerItem(New ElementHost(New RunnableBase() {New LanguageElement()}),
                                                            StringDecoder.Decode("", 1),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 4), 1099),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 1), 1089), False),
                                             New RunnerItem(New ElementHost(New RunnableBase() {New ThemeElement()}), GetType(ThemeElement),
                                                            StringDecoder.Decode("", 0),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 3), 1090),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 3), 1091), False),
                                             New RunnerItem(New ElementHost(New RunnableBase() {New UpdateElement()}), GetType(UpdateElement),
                                                            StringDecoder.Decode("", 2),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 6), 1092),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 1), 1093), True),
                                             New RunnerItem(New ElementHost(New RunnableBase() {New PrivacyElement()}),
                                                            StringDecoder.Decode("", 0),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 0), 1094),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 7), 1095), False),
                                             New RunnerItem(New ElementHost(New RunnableBase() {New ShortcutElement()}), GetType(ShortcutElement),
                                                            StringDecoder.Decode("", 8),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 0), 1096),
                                                            Localizator.SG.Tr(StringDecoder.Decode("", 7), 1097), True)
                                         })
        ' 60 is shown only while the optional StartupHelper.b call below runs. When that call is
        ' skipped, the value is replaced by 80 on the next statement.
        splash.Progress = 60
        ' Single-line If: the call happens only when AppFlags.q is True at this point, which is
        ' after LoadState and after two pages exist. When it is False, no work happens between the
        ' 60 and 80 updates.
        If AppFlags.q Then StartupHelper.b(False)
        ' 80 stays visible during the tweaks page, which creates the most controls in this method.
        splash.Progress = 80
        ' The tweaks page has three RunnerItems, and each hosts several ControlSection groups
        ' instead of a single element. ControlFactory.a turns every tweak, launcher or selector
        ' object into a Control, and some entries pass a second number (150 or 155) to it. The
        ' third section of the first item also passes 155 to the ControlSection constructor ahead
        ' of its title. Counting the arrays, the items hold 19, 27 and 25 controls, 71 in all. All
        ' three items set the trailing flag to True.
        Dim tweaksPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 0), 2550),
                                       New RunnerItem() {
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1098),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakEs()),
                                                                      ControlFactory.a(New TweakE2()),
                                                                      ControlFactory.a(New TweakE9()),
                                                                      ControlFactory.a(New TweakEw()),
                                                                      ControlFactory.a(New TweakEt()),
                                                                      ControlFactory.a(New TweakEz()),
                                                                      ControlFactory.a(New TweakEu()),
                                                                      ControlFactory.a(New LauncherE5(), 150)}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 6), 1099),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakE4()),
                                                                      ControlFactory.a(New TweakE1()),
                                                                      ControlFactory.a(New TweakE7()),
                                                                      ControlFactory.a(New TweakE0()),
                                                                      ControlFactory.a(New TweakE6()),
                                                                      ControlFactory.a(New TweakE8()),
                                                                      ControlFactory.a(New TweakEq())}),
                                               New ControlSection(155,
                                                                  Localizator.SG.Tr(StringDecoder.Decode("", 0), 1100),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New SelecterE3(), 155),
                                                                      ControlFactory.a(New SelecterEr(), 155),
                                                                      ControlFactory.a(New SelecterEy(), 155),
                                                                      ControlFactory.a(New SelecterEx(), 155)})}),
                                                          StringDecoder.Decode("", 2),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 8), 1101),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 2), 1102), True),
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1103),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakFt()),
                                                                      ControlFactory.a(New TweakFf()),
                                                                      ControlFactory.a(New TweakFx()),
                                                                      ControlFactory.a(New TweakFp()),
                                                                      ControlFactory.a(New TweakF1()),
                                                                      ControlFactory.a(New TweakFg()),
                                                                      ControlFactory.a(New TweakFs()),
                                                                      ControlFactory.a(New TweakFk()),
                                                                      ControlFactory.a(New TweakFm()),
                                                                      ControlFactory.a(New TweakFb())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 5), 1104),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakFl()),
                                                                      ControlFactory.a(New TweakFu()),
                                                                      ControlFactory.a(New TweakFd()),
                                                                      ControlFactory.a(New TweakFj())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1105),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakFc()),
                                                                      ControlFactory.a(New TweakFe()),
                                                                      ControlFactory.a(New TweakFn()),
                                                                      ControlFactory.a(New TweakFo()),
                                                                      ControlFactory.a(New TweakFw()),
                                                                      ControlFactory.a(New TweakFr()),
                                                                      ControlFactory.a(New TweakFq()),
                                                                      ControlFactory.a(New TweakFv()),
                                                                      ControlFactory.a(New TweakFi()),
                                                                      ControlFactory.a(New TweakFh())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1106),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakFz()),
                                                                      ControlFactory.a(New TweakF0()),
                                                                      ControlFactory.a(New TweakFy())})}),
                                                          StringDecoder.Decode("", 2),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 6), 1107),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 5), 1108), True),
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 3), 1109),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakDj()),
                                                                      ControlFactory.a(New TweakDk()),
                                                                      ControlFactory.a(New TweakDl()),
                                                                      ControlFactory.a(New TweakDm()),
                                                                      ControlFactory.a(New TweakDn()),
                                                                      ControlFactory.a(New TweakDo()),
                                                                      ControlFactory.a(New TweakDp()),
                                                                      ControlFactory.a(New TweakDq()),
                                                                      ControlFactory.a(New TweakDr())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 1), 1110),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakDt()),
                                                                      ControlFactory.a(New TweakEa()),
                                                                      ControlFactory.a(New TweakEb()),
                                                                      ControlFactory.a(New TweakEc()),
                                                                      ControlFactory.a(New TweakEd()),
                                                                      ControlFactory.a(New TweakEe()),
                                                                      ControlFactory.a(New TweakEf()),
                                                                      ControlFactory.a(New TweakEg()),
                                                                      ControlFactory.a(New TweakEi()),
                                                                      ControlFactory.a(New TweakEj()),
                                                                      ControlFactory.a(New TweakEk()),
                                                                      ControlFactory.a(New TweakEl()),
                                                                      ControlFactory.a(New TweakEm()),
                                                                      ControlFactory.a(New TweakEn()),
                                                                      ControlFactory.a(New TweakEo()),
                                                                      ControlFactory.a(New TweakEp())})}),
                                                          StringDecoder.Decode("", 1),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 4), 1111),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 1), 1112), True)
                                       })
        ' 90 stays visible while the tools page is built.
        splash.Progress = 90
        ' The tools page has four items. The second and third build their sections from
        ' SupportLinks results, and each of those sections passes one ControlFactory.a result
        ' directly instead of an array literal, so each holds a single control. The first three
        ' items pass an empty string as the last label, and only the fourth supplies two
        ' translated labels.
        Dim toolsPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1113),
                                      New RunnerItem() {
                                          New RunnerItem(New ElementHost(New RunnableBase() {New InstallerElement()}),
                                                         StringDecoder.Decode("", 0),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 7), 1125), "", False),
                                          New RunnerItem(New ElementHost(New RunnableBase() {
                                              New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1126), ControlFactory.a(SupportLinks.a())),
                                              New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 5), 1127), ControlFactory.a(SupportLinks.e()))}),
                                                         StringDecoder.Decode("", 8),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 3), 1128), "", False),
                                          New RunnerItem(New ElementHost(New RunnableBase() {
                                              New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1129), ControlFactory.a(SupportLinks.c())),
                                              New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 7), 1109), ControlFactory.a(SupportLinks.d())),
                                              New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 2), 1107), ControlFactory.a(SupportLinks.b()))}),
                                                         StringDecoder.Decode("", 1),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 6), 1130), "", True),
                                          New RunnerItem(New ElementHost(New RunnableBase() {New ActionElementIn()}),
                                                         StringDecoder.Decode("", 2),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 5), 1131),
                                                         Localizator.SG.Tr(StringDecoder.Decode("", 2), 1132), True)
                                      })
        ' 95 stays visible while the system page is built.
        splash.Progress = 95
        ' The system page has four items, all passing an empty string as the second label. The
        ' third item's first section passes 2 between its title and its control array, which
        ' selects another ControlSection overload. The second item mixes one tweak control with
        ' three selectors that get 200 as ControlFactory.a's second argument. Only the last item
        ' sets the trailing flag to True.
        Dim systemPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 3), 1133),
                                       New RunnerItem() {
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 6), 1134),
                                                                  New System.Windows.Forms.Control() {ControlFactory.a(New SelectTweakGb())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 1), 1135),
                                                                  New System.Windows.Forms.Control() {ControlFactory.a(New SelectTweakGc())})}),
                                                          StringDecoder.Decode("", 7),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 5), 1136), "", False),
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1137),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakGi()),
                                                                      ControlFactory.a(New TweakGj()),
                                                                      ControlFactory.a(New TweakGk()),
                                                                      ControlFactory.a(New TweakGl()),
                                                                      ControlFactory.a(New TweakGm()),
                                                                      ControlFactory.a(New TweakGh())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1138),
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakGd()),
                                                                      ControlFactory.a(New SelecterGe(), 200),
                                                                      ControlFactory.a(New SelecterGf(), 200),
                                                                      ControlFactory.a(New SelecterGg(), 200)})}),
                                                          StringDecoder.Decode("", 5),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 4), 1139), "", False),
                                           New RunnerItem(New ElementHost(New RunnableBase() {
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 0), 1140), 2,
                                                                  New System.Windows.Forms.Control() {
                                                                      ControlFactory.a(New TweakF7()),
                                                                      ControlFactory.a(New TweakF8()),
                                                                      ControlFactory.a(New TweakF9())}),
                                               New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 4), 1141),
                                                                  New System.Windows.Forms.Control() {ControlFactory.a(New SelectTweakGa())})}),
                                                          StringDecoder.Decode("", 1),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 4), 1142), "", False),
                                           New RunnerItem(New ElementHost(New RunnableBase() {New ShortcutElementI0()}),
                                                          StringDecoder.Decode("", 1),
                                                          Localizator.SG.Tr(StringDecoder.Decode("", 7), 1099), "", True)
                                       })
        ' 97 is the last intermediate value, and the info page is built while it is shown.
        splash.Progress = 97
        ' The info page has three items. The first item's opening section places a HeaderElement
        ' directly in its control array next to a factory-made control, so that array holds
        ' controls from both sources. That section's title and the item's first label are decoded
        ' strings passed without Localizator.SG.Tr, whereas every other section title in this
        ' method goes through it.
        Dim infoPage As New ScanPage(Localizator.SG.Tr(StringDecoder.Decode("", 8), 1145),
                                     New RunnerItem() {
                                         New RunnerItem(New ElementHost(New RunnableBase() {
                                             New ControlSection(StringDecoder.Decode("", 8),
                                                                New System.Windows.Forms.Control() {
                                                                    New HeaderElement(),
                                                                    ControlFactory.a(New TweakEv())}),
                                             New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 3), 1154),
                                                                New System.Windows.Forms.Control() {
                                                                    ControlFactory.a(New TweakD0()),
                                                                    ControlFactory.a(New TweakD1()),
                                                                    ControlFactory.a(New TweakD2()),
                                                                    ControlFactory.a(New TweakD3()),
                                                                    ControlFactory.a(New TweakD4()),
                                                                    ControlFactory.a(New TweakD5()),
                                                                    ControlFactory.a(New TweakD6()),
                                                                    ControlFactory.a(New TweakD7()),
                                                                    ControlFactory.a(New TweakD8())}),
                                             New ControlSection(Localizator.SG.Tr(StringDecoder.Decode("", 6), 1155),
                                                                New System.Windows.Forms.Control() {
                                                                    ControlFactory.a(New TweakD9()),
                                                                    ControlFactory.a(New TweakDa()),
                                                                    ControlFactory.a(New TweakDb()),
                                                                    ControlFactory.a(New TweakDc()),
                                                                    ControlFactory.a(New TweakDd()),
                                                                    ControlFactory.a(New TweakDe())})}),
                                                        StringDecoder.Decode("", 2),
                                                        StringDecoder.Decode("", 6), "", False),
                                         New RunnerItem(New ElementHost(New RunnableBase() {New ActionElementIe()}),
                                                        StringDecoder.Decode("", 1),
                                                        Localizator.SG.Tr(StringDecoder.Decode("", 1), 1169),
                                                        Localizator.SG.Tr(StringDecoder.Decode("", 1), 1170), True),
                                         New RunnerItem(New ElementHost(New RunnableBase() {New ActionElementIa()}),
                                                        StringDecoder.Decode("", 1),
                                                        Localizator.SG.Tr(StringDecoder.Decode("", 8), 2551), "", True)
                                     })
        ' Set only after all six pages exist. If any constructor above throws, the exception
        ' leaves BuildPages with the bar at the last value reached and no pages returned.
        splash.Progress = 100

        ' The returned order is start, settings, tweaks, tools, system, info. Any caller that
        ' indexes into this array depends on that order, so inserting a page shifts every later
        ' index.
        Return New ScanPage() {startPage, settingsPage, tweaksPage, toolsPage, systemPage, infoPage}
    End Function
End Module
