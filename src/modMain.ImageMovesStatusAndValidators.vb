' Places image files in a destination folder and records each placed page in the destination
' database, reports progress on the main form's status label, and holds validators that check
' field lengths before building domain records. For each image, SetAndMoveImages moves or copies
' the file according to the copy mode. Then, only if the destination file exists, it stores the
' image row and rewrites the document's page count from a fresh database count. Status is built
' with a total, advanced through incrementCount and shown through UpdateStatus or UpdateMessage.
' Those two share one last-update time, so a message write also delays the next status write. Each
' validator is filled through its setters and then turned into a domain object by Validate.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.Remoting.Messaging

Imports ConversionStorage

Partial Module modMain
    ''' <summary>
    ''' Handles one image whose full source path is given. When the source file is missing, nothing
    ''' is logged and no database row is written. In overwrite mode with no existing destination,
    ''' the copy runs outside a Try, so a failure there propagates to the caller.
    ''' </summary>
    Public Sub SetAndMoveImages(image As ConversionStorage.Domain.Image, srcPathFile As String, destPath As String, sqlDestConnection As SqlConnection, copyMoveType As GlobalMethods.CopyOrMoveImage)
        Dim DocID As Integer = image.DocID
        Dim RelativePath As String = image.RelativePath
        Dim PageNumber As Integer = image.PageNumber
        Dim FileName As String = image.FileName

        ' FileName is joined with a backslash, so destPath is expected without a trailing
        ' separator.
        Dim destPathFile As String = destPath & "\" & FileName

        ' The folder is created before any move or copy, because File.Move and File.Copy need the
        ' target directory to exist.
        If Not Directory.Exists(destPath) Then Directory.CreateDirectory(destPath)

        If File.Exists(srcPathFile) Then
            If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                Try
                    ' File.Move throws when the destination exists or the move fails. Every
                    ' failure is caught and logged, and the source file stays in place.
                    File.Move(srcPathFile, destPathFile)
                Catch ex As Exception
                    frmMain.WriteLogEntry(FileName + " image file not moved: " + ex.Message)
                End Try
            ElseIf copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip Then
                ' Copying with overwrite off throws when the destination already exists. That is
                ' logged, and the existing file then still satisfies the database step below.
                Try
                    File.Copy(srcPathFile, destPathFile, False)
                Catch ex As Exception
                    frmMain.WriteLogEntry(FileName + " image file not copied: " + ex.Message)
                End Try
            Else
                ' The Try is used only when a destination already exists, where a locked or
                ' read-only target can make the overwrite fail.
                If File.Exists(destPathFile) Then
                    Try
                        File.Copy(srcPathFile, destPathFile, True)
                    Catch ex As Exception
                        frmMain.WriteLogEntry(FileName + " image file not copied: " + ex.Message)
                    End Try
                Else
                    File.Copy(srcPathFile, destPathFile, True)
                End If
            End If

            ' Runs when the destination file is there, even if the move or copy above failed and
            ' was only logged (an existing destination is kept). The existence check keeps a rerun
            ' from adding the same page twice. The page count is then recomputed from the database.
            If File.Exists(destPathFile) AndAlso Not GlobalMethods.ImageExists(sqlDestConnection, DocID, PageNumber) Then
                ConversionStorage.DataController.Images.StoreImage(image)
                GlobalMethods.UpdateDocPages(sqlDestConnection, DocID, GlobalMethods.GetDocPages(sqlDestConnection, DocID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a batch of images whose source files are numbered sequentially rather than named.
    ''' Images and files are paired by position, and the counter advances even when a source file is
    ''' missing. If an unguarded copy throws, the loop stops and the remaining images are not
    ''' processed.
    ''' </summary>
    Public Sub SetAndMoveImages(imagesList As List(Of ConversionStorage.Domain.Image), srcFileVal As Integer, srcPath As String, destPath As String, sqlDestConnection As SqlConnection, copyMoveType As GlobalMethods.CopyOrMoveImage)
        ' The counter starts one below srcFileVal because it is incremented at the top of each
        ' pass, so the first image uses srcFileVal itself.
        Dim nextCount As Integer = srcFileVal - 1
        For Each image As ConversionStorage.Domain.Image In imagesList
            nextCount += 1

            ' The name is the counter padded to eight digits. For example, srcFileVal 5 gives
            ' 00000005.tif for the first image and 00000006.tif for the second.
            Dim srcFile As String = nextCount.ToString.PadLeft(8, "0"c) + ".tif"

            Dim DocID As Integer = image.DocID
            Dim RelativePath As String = image.RelativePath
            Dim PageNumber As Integer = image.PageNumber
            Dim FileName As String = image.FileName

            ' Unlike the destination path, no separator is inserted here, so srcPath must already
            ' end with one.
            Dim srcPathFile As String = srcPath & srcFile
            Dim destPathFile As String = destPath & "\" & FileName

            If Not Directory.Exists(destPath) Then Directory.CreateDirectory(destPath)

            If File.Exists(srcPathFile) Then
                If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                    Try
                        File.Move(srcPathFile, destPathFile)
                    Catch ex As Exception
                        frmMain.WriteLogEntry(FileName + " image file not moved: " + ex.Message)
                    End Try
                ElseIf copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip Then
                    Try
                        File.Copy(srcPathFile, destPathFile, False)
                    Catch ex As Exception
                        frmMain.WriteLogEntry(FileName + " image file not copied: " + ex.Message)
                    End Try
                Else
                    If File.Exists(destPathFile) Then
                        Try
                            File.Copy(srcPathFile, destPathFile, True)
                        Catch ex As Exception
                            frmMain.WriteLogEntry(FileName + " image file not copied: " + ex.Message)
                        End Try
                    Else
                        File.Copy(srcPathFile, destPathFile, True)
                    End If
                End If

                ' Runs when the destination file is there, even if the move or copy above failed
                ' and was only logged (an existing destination is kept). The existence check keeps
                ' a rerun from adding the same page twice.
                If File.Exists(destPathFile) AndAlso Not GlobalMethods.ImageExists(sqlDestConnection, DocID, PageNumber) Then
                    ' The page count is recomputed after every stored page, so it stays correct
                    ' even if the loop stops partway through.
                    ConversionStorage.DataController.Images.StoreImage(image)
                    GlobalMethods.UpdateDocPages(sqlDestConnection, DocID, GlobalMethods.GetDocPages(sqlDestConnection, DocID))
                End If
            End If
        Next
    End Sub
End Module

    ''' <summary>
    ''' Throttles writes to frmMain.lblStatus and estimates the time remaining from the elapsed time
    ''' and the completed fraction of iTotal.
    ''' </summary>
    Public Class Status
        Private iTotal As Integer
        Private currentCount As Integer = 0
        Private previousCount As Integer = 0
        ''' <summary>
        ''' Starting at -1 makes the first percent computed always count as a change.
        ''' </summary>
        Private previousPercent As Integer = -1
        ''' <summary>
        ''' The field starts at the default Date value, so the first call to either update method
        ''' passes the time check immediately.
        ''' </summary>
        Private dtLastUpdate As Date
        Private dtStartDate As Date

        Public Sub New(ByVal Total As Integer)
            iTotal = Total
            dtStartDate = Now
        End Sub

        ''' <summary>
        ''' Writes at most once a second unless Force is set. Application.DoEvents processes pending
        ''' window messages so the label repaints during long work on the UI thread.
        ''' </summary>
        Public Sub UpdateMessage(ByVal Message As String, Optional ByVal Force As Boolean = False)
            If dtLastUpdate.AddSeconds(1) <= Now Or Force = True Then
                frmMain.lblStatus.Text = Message
                Application.DoEvents()
                dtLastUpdate = Now
            End If
        End Sub

        ''' <summary>
        ''' Runs at most every five seconds unless forced. With a total, the label is rewritten only
        ''' when the percent has changed or 15 seconds have passed since the last write.
        ''' </summary>
        Public Sub UpdateStatus(ByVal Message As String, Optional ByVal Force As Boolean = False)
            If dtLastUpdate.AddSeconds(5) <= Now Or Force = True Then
                If iTotal > 0 Then
                    ' CInt rounds half to even. For example, 37 of 200 gives 18.5, which becomes
                    ' 18.
                    Dim percent As Integer = CInt(100 * currentCount / iTotal)
                    If previousPercent <> percent Or dtLastUpdate.AddSeconds(15) <= Now Then
                        ' Zero is raised to one so the ETA division below cannot divide by zero.
                        ' The label then shows 1% before any real progress.
                        If percent = 0 Then
                            percent = 1
                        End If

                        ' Estimated time remaining: elapsed ticks times 100 divided by percent
                        ' done, less the time elapsed. Example: 10 minutes elapsed at 25% gives 30
                        ' minutes.
                        Dim elapsed As Long = Now.Subtract(dtStartDate).Ticks
                        Dim runTime As Long = CLng(elapsed * 100 / percent) - elapsed
                        Dim dtEstTime As TimeSpan = New TimeSpan(runTime)

                        ' Hours are truncated from TotalHours, so they can exceed 24. Minutes is
                        ' only the 0–59 component of the estimate.
                        frmMain.lblStatus.Text = " Percent: " + percent.ToString() + "%" + " Count: " + currentCount.ToString + " " + Message + " ETA: " + Int(dtEstTime.TotalHours).ToString() + " hours " + dtEstTime.Minutes.ToString() + " minutes"
                        dtLastUpdate = Now
                    End If
                    ' This is saved even when no label write happened, so a changed percent is
                    ' compared against the last computed value, not the last displayed one.
                    previousPercent = percent
                Else
                    ' Without a total, the label shows the count and the number added since the
                    ' previous throttled pass, and the ETA is left blank.
                    frmMain.lblStatus.Text = Message + " Count: " + currentCount.ToString + " (" + (currentCount - previousCount).ToString + ") ETA: "
                    dtLastUpdate = Now
                End If

                ' The change in count shown in the no-total branch is measured from this point.
                previousCount = currentCount
                Application.DoEvents()
            End If
        End Sub

        ''' <summary>
        ''' Counts only; the label changes on the next UpdateStatus that passes the throttle.
        ''' </summary>
        Public Sub incrementCount()
            currentCount += 1
        End Sub

        Public Sub incrementCount(ByVal amount As Integer)
            currentCount += amount
        End Sub
    End Class

#Region "Classes"
    ''' <summary>
    ''' Holds a document ID and an assessor number of up to 30 characters. Validate packages them
    ''' without further checks, giving DocID 0 and an empty number if the setters were never called.
    ''' </summary>
    Public Class AssessorNumbersValidator
        Private iDocID As Integer = 0
        Private sAssessorNumber As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub setDocID(ByVal DocID As Integer)
            iDocID = DocID
        End Sub

        Public Sub setAssessorNumber(ByVal AssessorNumber As String)
            ' No log list is passed, so any value longer than 30 characters throws instead of
            ' being truncated.
            setAssessorNumber(AssessorNumber, False, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' A value over 30 characters is cut to its first 30 only when logging is requested and
        ''' both the list and the template are given. A comment log is then added, recording the
        ''' full and the truncated value. Otherwise, an ArgumentException is thrown. A null value
        ''' fails at .Length.
        ''' </summary>
        Public Sub setAssessorNumber(ByVal AssessorNumber As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
            If AssessorNumber.Length > 30 Then
                If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                    ' Truncation happens first so that NewValue in the log holds the shortened
                    ' text.
                    sAssessorNumber = AssessorNumber.Substring(0, 30)
                    logs.Add(
                        New ConversionStorage.Domain.ConversionLog With {.DocNumber = logTemplate.DocNumber,
                        .ConversionSection = logTemplate.ConversionSection,
                        .Type = GlobalEnums.LogType.Comment.ToString(),
                        .Comment = "Truncating Assessor Number",
                        .Exception = "Assessor Number value is longer than 30 characters, truncating this value",
                        .OriginalValue = AssessorNumber,
                        .NewValue = sAssessorNumber})
                Else
                    Throw New ArgumentException("Assessor Number value is longer than 30 characters", NameOf(AssessorNumber))
                End If
            Else
                sAssessorNumber = AssessorNumber
            End If
        End Sub

        Public Enum Field
            AssessorNumber
        End Enum

        Public Function Validate() As ConversionStorage.Domain.AssessorNumber
            Return New ConversionStorage.Domain.AssessorNumber With {.DocID = iDocID, .AssessorNumber = sAssessorNumber}
        End Function
    End Class

    ''' <summary>
    ''' Same pattern as the assessor validator, with a 50-character limit on the city name.
    ''' </summary>
    Public Class CitiesValidator
        Private sCityName As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub setCitynName(ByVal CityName As String)
            ' Passes no log list, so names longer than 50 characters throw.
            setCityName(CityName, False, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' A 60-character name is cut to its first 50 and logged only when logMessage is True and
        ''' both logs and logTemplate are supplied. Otherwise, it raises an ArgumentException.
        ''' </summary>
        Public Sub setCityName(ByVal CityName As String, ByVal logMessage As Boolean, ByVal logs As List(Of ConversionStorage.Domain.ConversionLog), ByVal logTemplate As ConversionStorage.Domain.ConversionLog)
            If CityName.Length > 50 Then
                If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
                    sCityName = CityName.Substring(0, 50)
                    logs.Add(
                        New ConversionStorage.Domain.ConversionLog With {.DocNumber = logTemplate.DocNumber,
                        .ConversionSection = logTemplate.ConversionSection,
                        .Type = GlobalEnums.LogType.Comment.ToString(),
                        .Comment = "Truncating City Name",
                        .Exception = "City Name value is longer than 50 characters, truncating this value",
                        .OriginalValue = CityName,
                        .NewValue = sCityName})
                Else
                    Throw New ArgumentException("City Name value is longer than 50 characters", NameOf(CityName))
                End If
            Else
                sCityName = CityName
            End If
        End Sub

        Public Enum Field
            CityName
        End Enum

        Public Function Validate() As ConversionStorage.Domain.City
            Return New ConversionStorage.Domain.City With {.CityName = sCityName}
        End Function

    End Class

    ''' <summary>
    ''' Each string setter rejects overlong input with ArgumentOutOfRangeException, leaving the
    ''' field unchanged. Passing Nothing fails at .Length.
    ''' </summary>
    Public Class CustomersValidator
        Private sName As String = String.Empty
        Private sAddress1 As String = String.Empty
        Private sAddress2 As String = String.Empty
        Private sCity As String = String.Empty
        Private sState As String = String.Empty
        Private sZip As String = String.Empty
        Private sPhone As String = String.Empty
        Private sFax As String = String.Empty
        Private sEmail As String = String.Empty
        Private bCredit As Boolean = False
        Private bDebit As Boolean = False
        Private iLimit As Integer = 0
        Private bActive As Boolean = True
        Private iAccountType As Integer = 0
        Private bPrintReturnLabels As Boolean = False
        Private sExternalID As String = String.Empty
        Private sContact As String = String.Empty
        Private sNotes As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub setName(ByVal Name As String)
            If Name.Length > 50 Then Throw New ArgumentOutOfRangeException("Name", "Name must be 50 characters or fewer")
            sName = Name
        End Sub

        Public Sub setAddress1(ByVal Address1 As String)
            If Address1.Length > 50 Then Throw New ArgumentOutOfRangeException("Address1", "Address 1 must be 50 characters or fewer")
            sAddress1 = Address1
        End Sub

        Public Sub setAddress2(ByVal Address2 As String)
            If Address2.Length > 50 Then Throw New ArgumentOutOfRangeException("Address2", "Address 2 must be 50 characters or fewer")
            sAddress2 = Address2
        End Sub

        Public Sub setCity(ByVal City As String)
            If City.Length > 50 Then Throw New ArgumentOutOfRangeException("City", "City must be 50 characters or fewer")
            sCity = City
        End Sub

        Public Sub setState(ByVal State As String)
            ' Accepts zero to two characters, so an empty state passes.
            If State.Length > 2 Then Throw New ArgumentOutOfRangeException("State", "State must be 2 charaters")
            sState = State
        End Sub

        Public Sub setZip(ByVal Zip As String)
            ' Up to 10 characters, which allows a nine-digit zip with a hyphen.
            If Zip.Length > 10 Then Throw New ArgumentOutOfRangeException("Zip", "Zip must be 10 characters or fewer")
            sZip = Zip
        End Sub

        Public Sub setPhone(ByVal Phone As String)
            If Phone.Length > 50 Then Throw New ArgumentOutOfRangeException("Phone", "Phone must be 50 characters or fewer")
            sPhone = Phone
        End Sub

        Public Sub setFax(ByVal Fax As String)
            If Fax.Length > 50 Then Throw New ArgumentOutOfRangeException("Fax", "Fax must me 50 characters or fewer")
            sFax = Fax
        End Sub

        Public Sub setEMail(ByVal EMail As String)
            If EMail.Length > 100 Then Throw New ArgumentOutOfRangeException("EmailAddress", "EmailAddress must be 100 characters or fewer")
            sEmail = EMail
        End Sub

        ''' <summary>
        ''' Can only turn the flag on: once True, a later call with False leaves it True.
        ''' </summary>
        Public Sub setCredit(ByVal Credit As Boolean)
            If Credit Then bCredit = True
        End Sub

        Public Sub setDebit(ByVal Debit As Boolean)
            If Debit Then bDebit = True
        End Sub

        Public Sub setExternalID(ByVal ExternalID As String)
            If ExternalID.Length > 20 Then Throw New ArgumentOutOfRangeException("ExternalID", "External ID must be 20 characters or fewer")
            sExternalID = ExternalID
        End Sub

        Public Sub setContact(ByVal Contact As String)
            If Contact.Length > 50 Then Throw New ArgumentOutOfRangeException("Contact", "Contact must be 50 characters or fewer")
            sContact = Contact
        End Sub

        Public Sub setNotes(ByVal Notes As String)
            ' Notes build up across calls, with a new line only between entries. For example, "a"
            ' then "b" gives "a", a new line, then "b". No length limit is applied.
            If Not String.IsNullOrEmpty(sNotes) Then
                sNotes += Environment.NewLine + Notes
            Else
                sNotes += Notes
            End If
        End Sub

        Public Enum Field
            Name
            Address1
            Address2
            City
            State
            Zip
            Phone
            Fax
            EMail
            Credit
            Debit
            Limit
            Active
            AccountType
            PrintReturnLabels
            ExternalID
            Contact
            Notes
        End Enum

        ''' <summary>
        ''' Returns Nothing when no name was set, so callers must check the result before storing
        ''' it.
        ''' </summary>
        Public Function Validate() As ConversionStorage.Domain.Customer
            If Not String.IsNullOrEmpty(sName) Then
                Return New ConversionStorage.Domain.Customer With {.CustName = sName, .CustAddress1 = sAddress1, .CustAddress2 = sAddress2, .CustCity = sCity, .CustState = sState, .CustZip = sZip, .CustPhone = sPhone, .CustFax = sFax, .CustEmail = sEmail, .CustCredit = bCredit, .CustDebit = bDebit, .CustPrintReturnLabels = bPrintReturnLabels, .ExternalID = sExternalID, .Contact = sContact, .Notes = sNotes}
            Else
                Return Nothing
            End If
        End Function
    End Class

#End Region
