<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared by the tests: the central database (the SQL Server stand-in that test.sh starts), a
''' device folder, and forms driven on an STA thread with a timer that sees every open form.
''' </summary>
Module Helpers

    Function Query(ByVal strSql As String, ByVal ParamArray aspParams As SqlParameter()) As DataTable
        Return SQLHelper.ExecuteDataSet(mdlDownload.gstrConnectionString, CommandType.Text, strSql, aspParams).Tables(0)
    End Function

    Sub ResetCentral()
        For Each strTable As String In {"StocktakeDetail", "Stocktake", "Products", "Users"}
            SQLHelper.ExecuteNonQuery(mdlDownload.gstrConnectionString, CommandType.Text, "DELETE FROM " & strTable)
        Next
    End Sub

    ''' <summary>
    ''' A stocktake with one line per product given as {description, barcode}; each line weighs
    ''' 1.5, counts 2 and costs 3.
    ''' </summary>
    Function AddStocktake(ByVal dtDate As Date, ByVal blnExported As Boolean, ByVal ParamArray astrProducts As String()()) As Guid
        Dim guidID As Guid = clsStocktake.Insert(dtDate, astrProducts.Length, 3D * astrProducts.Length, blnExported, True)
        Using conn As New SqlConnection(mdlDownload.gstrConnectionString)
            conn.Open()
            For Each astrProduct As String() In astrProducts
                Dim guidProduct As Guid = Guid.NewGuid
                clsProducts.Insert(guidProduct, astrProduct(1), astrProduct(0), 3D)
                clsStocktakeDetail.Insert(conn, Guid.NewGuid, guidID, dtDate, guidProduct, 1.5D, 2, 3D, dtDate)
            Next
        End Using
        Return guidID
    End Function

    ''' <summary>
    ''' Runs body with the central database's connection string pointed at a port where nothing
    ''' listens, and puts the string back afterwards.
    ''' </summary>
    Sub WithoutCentral(ByVal body As Action)
        Dim strOld As String = mdlDownload.gstrConnectionString
        mdlDownload.gstrConnectionString = strOld.Replace(",14330", ",1") & ";Connect Timeout=2"
        Try
            body()
        Finally
            mdlDownload.gstrConnectionString = strOld
        End Try
    End Sub

    Private m_thrUi As Threading.Thread
    Private ReadOnly m_bcBodies As New Concurrent.BlockingCollection(Of Action)

    ''' <summary>
    ''' Starts the one STA thread that all tests' forms share, as the program runs on one thread:
    ''' Mono's WinForms keeps its state, such as where Application.Exit posts its quit message,
    ''' with the thread that first used it, so WinForms and the program's module start there.
    ''' </summary>
    Sub StartUi()
        If m_thrUi IsNot Nothing Then Return
        m_thrUi = New Threading.Thread(Sub()
                                           Application.DoEvents()
                                           Dim strInit As String = mdlDownload.gstrConnectionString
                                           For Each acBody As Action In m_bcBodies.GetConsumingEnumerable()
                                               acBody()
                                           Next
                                       End Sub) With {.IsBackground = True}
        m_thrUi.SetApartmentState(Threading.ApartmentState.STA)
        m_thrUi.Start()
        RunSta(Sub() Return)
    End Sub

    Sub RunSta(ByVal body As Action)
        StartUi()
        Dim exError As Exception = Nothing
        Using mreDone As New Threading.ManualResetEventSlim
            m_bcBodies.Add(Sub()
                               Try
                                   ' Mono starts no timer on a thread without a message queue; this
                                   ' also drops a quit message that Application.Exit left.
                                   Application.DoEvents()
                                   body()
                               Catch ex As Exception
                                   exError = ex
                               Finally
                                   For Each frm As Form In m_setSeen
                                       frm.Dispose()
                                   Next
                                   m_setSeen.Clear()
                               End Try
                               mreDone.Set()
                           End Sub)
            mreDone.Wait()
        End Using
        If exError Is Nothing Then exError = m_exWatch
        m_exWatch = Nothing
        If exError IsNot Nothing Then Throw New Exception(exError.ToString(), exError)
    End Sub

    Private m_exWatch As Exception
    Private ReadOnly m_setSeen As New HashSet(Of Form)

    ''' <summary>
    ''' Calls handler with each open form every 100 ms on this thread, modal loops included. What
    ''' the handler throws closes that form and fails the test at the end of RunSta, which also
    ''' disposes the forms seen: Mono's finalizers fail on them once the display is closed.
    ''' </summary>
    Function Watch(ByVal handler As Action(Of Form)) As Timer
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray
                                     m_setSeen.Add(frm)
                                     Try
                                         handler(frm)
                                     Catch ex As Exception
                                         If m_exWatch Is Nothing Then m_exWatch = ex
                                         frm.Close()
                                     End Try
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    ''' <summary>
    ''' The text of a message box that Mono's WinForms shows; Nothing for other forms.
    ''' </summary>
    Function MessageText(ByVal frm As Form) As String
        Dim fiText As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(fiText Is Nothing, Nothing, fiText.GetValue(frm))
    End Function

    Function CallPrivate(ByVal target As Object, ByVal strName As String, ByVal ParamArray aobjArgs As Object()) As Object
        Dim tType As Type = If(TypeOf target Is Type, target, target.GetType())
        Dim miMethod As MethodInfo = tType.GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).
            First(Function(m) m.Name = strName AndAlso m.GetParameters.Length = aobjArgs.Length)
        Return miMethod.Invoke(If(TypeOf target Is Type, Nothing, target), aobjArgs)
    End Function

    Function GetPrivate(ByVal target As Object, ByVal strName As String) As Object
        Dim tType As Type = If(TypeOf target Is Type, target, target.GetType())
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
        Dim piProperty As PropertyInfo = tType.GetProperty(strName, flags)
        Dim objTarget As Object = If(TypeOf target Is Type, Nothing, target)
        If piProperty IsNot Nothing Then Return piProperty.GetValue(objTarget)
        Return tType.GetField(strName, flags).GetValue(objTarget)
    End Function

End Module

Public MustInherit Class UiTest
    Protected Sub New()
        StartUi()
    End Sub
End Class
