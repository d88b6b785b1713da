' Collects the service's relative route templates as string constants, nested first by resource
' and then by scope. Most World members carry no tenant segments and most Client members begin
' Clients/{ClientID}. Account members usually add /Accounts/{AccountID} and User members
' /Users/{UserID}, and many test-level paths go on through /Classes/{ClassID}/Tests/{TestID}.
' Nothing is built at run time: each member is a compile-time Const, so callers refer to a
' template by its dotted name, such as Routes.Batches.Client.Item, instead of repeating the text.
' Within a group several members often hold identical text, such as Item, Update and Delete, so
' the template alone does not separate those operations.
Partial Public NotInheritable Class Routes

    ''' <summary> accounts </summary>
    Partial Public Structure Accounts

        Partial Public Structure Account

            Partial Public Structure Applications
                ''' <summary>
                ''' Account-level application links. Add stops at the Applications collection and
                ''' Delete adds {ApplicationID}. With ClientID 4, AccountID 9 and ApplicationID 2,
                ''' Delete resolves to Clients/4/Accounts/9/Applications/2, while Add stays at
                ''' Clients/4/Accounts/9/Applications. The Add text also equals
                ''' Applications.Account.List further down.
                ''' </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Applications"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Applications/{ApplicationID}"
            End Structure


            Partial Public Structure Images

                ''' <summary> route used to pre-process images </summary>
                Public Const Preprocess As String = "Clients/{ClientID}/Accounts/{AccountID}/Images/Preprocess"
                ''' <summary> route used to process images </summary>
                Public Const Process As String = "Clients/{ClientID}/Accounts/{AccountID}/Images/Process"
                ''' <summary> route used to add images </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Images"
            End Structure

            Partial Public Structure Legend
                ''' <summary>
                ''' Exists appends a literal Exists segment to the bare Legend path. Item, Add and
                ''' Delete below carry no legend identifier at all, so the client and account
                ''' placeholders are the only keys. With ClientID 4 and AccountID 9, all three
                ''' resolve to Clients/4/Accounts/9/Legend.
                ''' </summary>
                Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Legend/Exists"
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Legend"

                ''' <summary>
                ''' Add and Delete repeat Item's text exactly, so nothing in the strings separates
                ''' the three operations. Any change to one segment has to be made in all three for
                ''' them to stay identical.
                ''' </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Legend"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Legend"
            End Structure

            Partial Public Structure Logo
                ''' <summary>
                ''' Logo follows the Legend layout with Logo in place of Legend. It has one Exists
                ''' path with a literal suffix, and Item, Add and Delete all sit on the bare
                ''' Clients/{ClientID}/Accounts/{AccountID}/Logo path with no logo identifier.
                ''' </summary>
                Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Logo/Exists"
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Logo"

                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Logo"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Logo"
            End Structure

            Partial Public Structure MaintenanceMode


                ''' <summary> account maintenance mode </summary>
                Public Const Activate As String = "Clients/{ClientID}/Accounts/{AccountID}/MaintenanceMode"

                ''' <summary> account maintenance mode </summary>
                Public Const Deactivate As String = Activate

            End Structure

        End Structure

        Partial Public Structure Client

            ''' <summary> client accounts </summary>
            Public Const Query As String = "Clients/{ClientID}/AccountsQuery"
            ''' <summary> client accounts </summary>
            Public Const [List] As String = "Clients/{ClientID}/Accounts"
            ''' <summary> client accounts </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}"
            ''' <summary> client accounts </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts"

            ''' <summary> client accounts </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/AddRange"
            ''' <summary> client accounts </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}"

            ''' <summary> client accounts </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/DeleteRange"

            ''' <summary> client accounts </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}"

            ''' <summary> client accounts range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/UpdateAccounts"

        End Structure

        Partial Public Structure World

            ''' <summary> world accounts </summary>
            Public Const Query As String = "AccountsQuery"
            ''' <summary> world accounts </summary>
            Public Const [List] As String = "Accounts"
            ''' <summary> world accounts </summary>
            Public Const [Exists] As String = "Accounts/Exists/{AccountID}"

        End Structure

    End Structure

    Partial Public Structure Applications

        Partial Public Structure Account
            ''' <summary>
            ''' Holds the same text as Accounts.Account.Applications.Add, so listing an account's
            ''' applications and adding one resolve to a single path. The client-scope list below
            ''' drops the Accounts/{AccountID} segments.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Applications"
        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Same text as Clients.Client.Applications.Add, so the client-level list and the
            ''' client-level add also share one path.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Applications"

            Partial Public Structure Accounts
                ''' <summary>
                ''' These links start from the application rather than the client. With
                ''' ApplicationID 3, ClientID 8 and AccountID 5, Delete resolves to
                ''' Applications/3/Clients/8/Accounts/5. AddRange resolves to the same path without
                ''' the trailing 5, so it names no single account.
                ''' </summary>
                Public Const AddRange As String = "Applications/{ApplicationID}/Clients/{ClientID}/Accounts"
                Public Const Delete As String = "Applications/{ApplicationID}/Clients/{ClientID}/Accounts/{AccountID}"
            End Structure
        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' World application paths have no tenant prefix. List and Add share Applications, and
            ''' Item, Delete and Update share Applications/{ApplicationID}, so with ApplicationID 12
            ''' those three all resolve to Applications/12.
            ''' </summary>
            Public Const List As String = "Applications"
            Public Const Item As String = "Applications/{ApplicationID}"
            Public Const Add As String = "Applications"
            Public Const Delete As String = "Applications/{ApplicationID}"
            Public Const Update As String = "Applications/{ApplicationID}"
            ''' <summary>
            ''' With ApplicationID 12 this resolves to Applications/Exists/12. The literal Exists
            ''' occupies the second segment, which is the segment that holds the ID in Item, Delete
            ''' and Update.
            ''' </summary>
            Public Const [Exists] As String = "Applications/Exists/{ApplicationID}"

            Partial Public Structure Clients
                ''' <summary>
                ''' Links clients to an application from the application side. AddRange stops at the
                ''' Clients collection and Delete adds {ClientID}, so with ApplicationID 3 and
                ''' ClientID 8, Delete resolves to Applications/3/Clients/8.
                ''' </summary>
                Public Const AddRange As String = "Applications/{ApplicationID}/Clients"
                ''' <summary>
                ''' Clients.Client.Applications.Delete further down names the same two keys in the
                ''' opposite order, giving Clients/8/Applications/3 for the same values.
                ''' </summary>
                Public Const Delete As String = "Applications/{ApplicationID}/Clients/{ClientID}"
            End Structure

        End Structure


    End Structure

    Partial Public Structure Authorizations

        Partial Public Structure Account
            ''' <summary>
            ''' The account, client and world scopes offer only a List of authorizations; the
            ''' single-authorization members exist only at user scope below. With ClientID 1 and
            ''' AccountID 2 this resolves to Clients/1/Accounts/2/Authorizations.
            ''' </summary>
            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Authorizations"
        End Structure

        Partial Public Structure Client
            ''' <summary>
            ''' Client-level list with the Accounts/{AccountID} segments removed, so ClientID 1
            ''' gives Clients/1/Authorizations.
            ''' </summary>
            Public Const [List] As String = "Clients/{ClientID}/Authorizations"
        End Structure

        Partial Public Structure User
            ''' <summary>
            ''' List and Add share the collection path, and Item, Delete and Update share the path
            ''' ending in {AuthorizationID}. With ClientID 1, AccountID 2, UserID 3 and
            ''' AuthorizationID 4, those three resolve to
            ''' Clients/1/Accounts/2/Users/3/Authorizations/4.
            ''' </summary>
            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Authorizations"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Authorizations/{AuthorizationID}"
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Authorizations"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Authorizations/{AuthorizationID}"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Authorizations/{AuthorizationID}"
        End Structure


        Partial Public Structure World
            ''' <summary>
            ''' The world list carries no placeholder, so it is the only member of this group that
            ''' needs no value filled in before use.
            ''' </summary>
            Public Const [List] As String = "Authorizations"
        End Structure

    End Structure
    Partial Public Structure Batches

        Partial Public Structure Account

            ''' <summary> account batches </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches"
            ''' <summary> account batches </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches/{BatchID}"


            ''' <summary> find batch by name </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/BatchLookup/{BatchName}"

            ''' <summary> account batches </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/BatchExists/{BatchName}"

            ''' <summary> account batches </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches"
            ''' <summary> account batches </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches/AddRange"
            ''' <summary> account batches </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches/{BatchID}"
            ''' <summary> account batches </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches/DeleteRange"
            ''' <summary> account batches </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches/{BatchID}"
            ''' <summary> account batches </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Batches"

        End Structure

        Partial Public Structure Client

            ''' <summary> client batches </summary>
            Public Const List As String = "Clients/{ClientID}/Batches"
            ''' <summary> client batches </summary>
            Public Const Item As String = "Clients/{ClientID}/Batches/{BatchID}"


            ''' <summary> find batch by name </summary>
            Public Const LookUp As String = "Clients/{ClientID}/BatchLookup/{BatchName}"

            ''' <summary> client batches </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/BatchExists/{BatchName}"

            ''' <summary> client batches </summary>
            Public Const Add As String = "Clients/{ClientID}/Batches"
            ''' <summary> client batches </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Batches/AddRange"
            ''' <summary> client batches </summary>
            Public Const Delete As String = "Clients/{ClientID}/Batches/{BatchID}"
            ''' <summary> client batches </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Batches/DeleteRange"
            ''' <summary> client batches </summary>
            Public Const Update As String = "Clients/{ClientID}/Batches/{BatchID}"
            ''' <summary> client batches </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Batches"

        End Structure

        Partial Public Structure User

            ''' <summary> user batches </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches"
            ''' <summary> user batches </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches/{BatchID}"


            ''' <summary> find batch by name </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/BatchLookup/{BatchName}"

            ''' <summary> user batches </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/BatchExists/{BatchName}"

            ''' <summary> user batches </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches"
            ''' <summary> user batches </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches/AddRange"
            ''' <summary> user batches </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches/{BatchID}"
            ''' <summary> user batches </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches/DeleteRange"
            ''' <summary> user batches </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches/{BatchID}"
            ''' <summary> user batches </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Batches"

        End Structure

        Partial Public Structure World

            ''' <summary> world batches </summary>
            Public Const List As String = "Batches"
            ''' <summary> world batches </summary>
            Public Const Item As String = "Batches/{BatchID}"


            ''' <summary> find batch by name </summary>
            Public Const LookUp As String = "BatchLookup/{BatchName}"

            ''' <summary> world batches </summary>
            Public Const [Exists] As String = "BatchExists/{BatchName}"

            ''' <summary> world batches </summary>
            Public Const Add As String = "Batches"
            ''' <summary> world batches </summary>
            Public Const AddRange As String = "Batches/AddRange"
            ''' <summary> world batches </summary>
            Public Const Delete As String = "Batches/{BatchID}"
            ''' <summary> world batches </summary>
            Public Const DeleteRange As String = "Batches/DeleteRange"
            ''' <summary> world batches </summary>
            Public Const Update As String = "Batches/{BatchID}"
            ''' <summary> world batches </summary>
            Public Const UpdateRange As String = "Batches"

        End Structure

    End Structure

    Partial Public Structure Classes

        Partial Public Structure Account

            ''' <summary>
            ''' Query sits beside the Classes collection as its own ClassesQuery segment rather than
            ''' below Classes, so it never occupies the segment where Update expects {ClassID}.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/ClassesQuery"

            ''' <summary>
            ''' Account scope has List, AddRange, DeleteRange, Update and UpdateRange but no single
            ''' Add, Item or Delete. Those exist at user scope, where each class is addressed under
            ''' Users/{UserID}.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Classes"
            ''' <summary>
            ''' AddRange and DeleteRange put a literal segment where Update puts {ClassID}. With
            ''' ClientID 1 and AccountID 2, AddRange resolves to
            ''' Clients/1/Accounts/2/Classes/AddRange, while Update with ClassID 40 resolves to
            ''' Clients/1/Accounts/2/Classes/40.
            ''' </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Classes/AddRange"
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Classes/DeleteRange"
            ''' <summary>
            ''' Update addresses one class at account scope by {ClassID} alone, with no user
            ''' segment. The user-scope Update below needs Users/{UserID} before Classes.
            ''' </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Classes/{ClassID}"
            ''' <summary> account classes range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/UpdateClasses"

        End Structure

        Partial Public Structure Client
            ''' <summary> client classes (i.e.. root classes belonging to account users) </summary>
            Public Const [List] As String = "Clients/{ClientID}/Classes"
        End Structure

        Partial Public Structure User
            ''' <summary>
            ''' User-scope Query mirrors the account one with Users/{UserID} inserted before
            ''' ClassesQuery, so UserID 3 gives
            ''' Clients/{ClientID}/Accounts/{AccountID}/Users/3/ClassesQuery.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ClassesQuery"

            ''' <summary>
            ''' List and Add share the collection path, and Item, Delete and Update share the path
            ''' ending in {ClassID}. Only the member name separates the operations that share text.
            ''' </summary>
            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes"
            ''' <summary>
            ''' With ClientID 1, AccountID 2, UserID 3 and ClassID 40 this resolves to
            ''' Clients/1/Accounts/2/Users/3/Classes/40. The Roster paths below extend exactly this
            ''' text.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}"
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes"
            ''' <summary>
            ''' AddRange and DeleteRange reuse the {ClassID} position for a literal segment, as at
            ''' account scope. UpdateRange instead uses a separate UpdateClasses segment directly
            ''' under the user.
            ''' </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/AddRange"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}"
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/DeleteRange"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}"

            ''' <summary> user classes range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/UpdateClasses"

            ''' <summary>
            ''' Exists and LookUp key on {PublicID} rather than {ClassID}, each under its own
            ''' literal segment. With PublicID C9, Exists ends in Classes/Exists/C9 and LookUp ends
            ''' in Classes/LookUp/C9.
            ''' </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/Exists/{PublicID}"
            ''' <summary>
            ''' The square brackets around LookUp, List, Exists and similar names are VB's
            ''' escaped-identifier syntax. They are not part of the name, so callers still write
            ''' Routes.Classes.User.LookUp, and the string value is unaffected.
            ''' </summary>
            Public Const [LookUp] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/LookUp/{PublicID}"

            Partial Public Structure Roster

                ''' <summary>
                ''' Roster paths extend the user-scope class Item path with /Roster. List and Add
                ''' share the bare Roster path, and Delete adds {StudentID}, so with ClassID 40 and
                ''' StudentID 9, Delete ends in Classes/40/Roster/9.
                ''' </summary>
                Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Roster"

                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Roster"

                ''' <summary>
                ''' The literal AddRange sits where Delete places {StudentID}; DeleteRange below
                ''' does the same with its own literal.
                ''' </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Roster/AddRange"

                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Roster/{StudentID}"

                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Roster/DeleteRange"

            End Structure

        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' World list with no tenant segments. Apart from this one, the client list above is
            ''' the only class list without an account segment.
            ''' </summary>
            Public Const List As String = "Classes"
        End Structure

    End Structure

    Partial Public Structure Clients

        Partial Public Structure Client
            Partial Public Structure Applications
                ''' <summary>
                ''' Client-level application links. Add has the same text as
                ''' Applications.Client.List, and Delete with ClientID 4 and ApplicationID 2
                ''' resolves to Clients/4/Applications/2.
                ''' </summary>
                Public Const Add As String = "Clients/{ClientID}/Applications"
                Public Const Delete As String = "Clients/{ClientID}/Applications/{ApplicationID}"
            End Structure


            Partial Public Structure Images

                ''' <summary> route used to pre-process images </summary>
                Public Const Preprocess As String = "Clients/{ClientID}/Images/Preprocess"
                ''' <summary> route used to process images </summary>
                Public Const Process As String = "Clients/{ClientID}/Images/Process"
                ''' <summary> route used to add images </summary>
                Public Const Add As String = "Clients/{ClientID}/Images"
            End Structure

            Partial Public Structure Legend

                ''' <summary>
                ''' Client-level counterpart of the account Legend group, with the
                ''' Accounts/{AccountID} segments dropped. Exists again adds a literal suffix, so
                ''' ClientID 4 gives Clients/4/Legend/Exists.
                ''' </summary>
                Public Const [Exists] As String = "Clients/{ClientID}/Legend/Exists"

                ''' <summary>
                ''' Item, Add and Delete hold identical text with no legend identifier. ClientID is
                ''' the only key, and the path alone does not separate the three operations.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Legend"

                Public Const Add As String = "Clients/{ClientID}/Legend"
                Public Const Delete As String = "Clients/{ClientID}/Legend"
            End Structure

            Partial Public Structure Logo
                ''' <summary>
                ''' Same layout as the client Legend group. Exists ends in Logo/Exists, and Item,
                ''' Add and Delete all resolve to Clients/{ClientID}/Logo.
                ''' </summary>
                Public Const [Exists] As String = "Clients/{ClientID}/Logo/Exists"
                Public Const Item As String = "Clients/{ClientID}/Logo"

                Public Const Add As String = "Clients/{ClientID}/Logo"
                Public Const Delete As String = "Clients/{ClientID}/Logo"
            End Structure

        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' Query uses the separate ClientsQuery segment instead of a path under Clients. This
            ''' keeps it out of the segment that Item, Delete and Update fill with {ClientID}.
            ''' </summary>
            Public Const Query As String = "ClientsQuery"
            ''' <summary>
            ''' List and Add share Clients, and Item, Delete and Update share Clients/{ClientID}, so
            ''' with ClientID 6 all three resolve to Clients/6.
            ''' </summary>
            Public Const [List] As String = "Clients"
            Public Const Item As String = "Clients/{ClientID}"
            Public Const Add As String = "Clients"
            Public Const Delete As String = "Clients/{ClientID}"
            Public Const Update As String = "Clients/{ClientID}"
            ''' <summary>
            ''' With ClientID 6 this resolves to Clients/Exists/6; the literal Exists occupies the
            ''' segment that holds the ID in Item.
            ''' </summary>
            Public Const [Exists] As String = "Clients/Exists/{ClientID}"

        End Structure


    End Structure

    Partial Public Structure Comments

        Partial Public Structure User
            Partial Public Structure Test
                ''' <summary>
                ''' Every comment path sits under one test, so each member needs client, account,
                ''' user, class and test values before any comment ID. List and Add share this
                ''' collection path.
                ''' </summary>
                Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments"

                ''' <summary>
                ''' Item and Delete share this path; with TestID 7 and CommentID 15 it ends in
                ''' Tests/7/Comments/15.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments/{CommentID}"

                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments"
                ''' <summary>
                ''' AddRange and DeleteRange put literal segments where Item and Delete put
                ''' {CommentID}.
                ''' </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments/AddRange"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments/{CommentID}"
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments/DeleteRange"

                ''' <summary>
                ''' Update carries no {CommentID} and matches List and Add exactly, so its path
                ''' names no particular comment.
                ''' </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Comments"
            End Structure
        End Structure

    End Structure

    Partial Public Structure Cultures
        ''' <summary>
        ''' Cultures hangs directly off Routes with no scope level beneath it. Item adds {CultureID}
        ''' to the List path, so CultureID 3 gives Cultures/3.
        ''' </summary>
        Public Const Item As String = "Cultures/{CultureID}"
        Public Const [List] As String = "Cultures"
    End Structure

    Partial Public Structure DeprecatedResponses

        Partial Public Structure User

            ''' <summary>
            ''' These paths address a response through Students/{StudentID}/Questions/{QuestionID},
            ''' whereas the Responses group further down uses Respondents/{RespondentID} in that
            ''' position. Student.Update below holds this same text.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/Response"

            Partial Public Structure CommentImage

                ''' <summary>
                ''' Item and Data take a {PageNumber}, while ItemRange and DataRange drop it and
                ''' pluralise the last segment. With PageNumber 2, Item ends in CommentImage/2 and
                ''' ItemRange ends in CommentImages.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/CommentImage/{PageNumber}"
                Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/CommentImages"
                ''' <summary>
                ''' Data differs from Item only in using CommentImageInfo in place of CommentImage,
                ''' and DataRange uses CommentImagesInfo.
                ''' </summary>
                Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/CommentImageInfo/{PageNumber}"
                Public Const DataRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/CommentImagesInfo"


            End Structure

            Partial Public Structure Image

                ''' <summary>
                ''' No page or image ID follows Image or ImageInfo, so the question ID is the last
                ''' key, and Item and Data differ only in that final segment.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/Image"
                Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/ImageInfo"

            End Structure

            Partial Public Structure Student

                ''' <summary>
                ''' List ends in Responses under one student, so it names no question, while Update
                ''' needs both {StudentID} and {QuestionID}.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Responses"
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Questions/{QuestionID}/Response"

            End Structure

            Partial Public Structure Students

                ''' <summary>
                ''' The plural Students list puts the literal Responses where Student.List puts
                ''' {StudentID}, giving Tests/{TestID}/Students/Responses.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/Responses"

            End Structure

        End Structure

    End Structure

    ''' <summary> email categories </summary>
    Partial Public Structure EmailCategories

        Partial Public Structure Client

            ''' <summary> list client email categories </summary>
            Public Const [List] As String = "Clients/{ClientID}/EmailCategories"
            ''' <summary> client email categories </summary>
            Public Const Item As String = "Clients/{ClientID}/EmailCategories/{EmailCategoryID}"

            ''' <summary> client email categories </summary>
            Public Const Add As String = "Clients/{ClientID}/EmailCategories"
            ''' <summary> client email categories range add </summary>
            Public Const AddRange As String = "Clients/{ClientID}/EmailCategories/AddRange"

            ''' <summary> client email categories </summary>
            Public Const Delete As String = "Clients/{ClientID}/EmailCategories/{EmailCategoryID}"
            ''' <summary> client email categories range delete </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/EmailCategories/DeleteRange"

            ''' <summary> client email categories </summary>
            Public Const Update As String = "Clients/{ClientID}/EmailCategories/{EmailCategoryID}"
            ''' <summary> client email categories range update</summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/EmailCategories"
        End Structure

        Partial Public Structure World

            ''' <summary> world email content </summary>
            Public Const [List] As String = "EmailCategories"
            ''' <summary> world email content </summary>
            Public Const Item As String = "EmailCategories/{EmailCategoryID}"

        End Structure

    End Structure

    ''' <summary> email merge values </summary>
    Partial Public Structure EmailMergeValues

        Partial Public Structure Client

            ''' <summary> list client email merge values </summary>
            Public Const [List] As String = "Clients/{ClientID}/EmailMergeValues"
            ''' <summary> client email merge values </summary>
            Public Const Item As String = "Clients/{ClientID}/EmailMergeValues/{EmailMergeValueID}"

            ''' <summary> client email merge values </summary>
            Public Const Add As String = "Clients/{ClientID}/EmailMergeValues"
            ''' <summary> client email merge values range add </summary>
            Public Const AddRange As String = "Clients/{ClientID}/EmailMergeValues/AddRange"


            ''' <summary> client email merge values </summary>
            Public Const Delete As String = "Clients/{ClientID}/EmailMergeValues/{EmailMergeValueID}"
            ''' <summary> client email merge values range delete </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/EmailMergeValues/DeleteRange"

            ''' <summary> client email merge values </summary>
            Public Const Update As String = "Clients/{ClientID}/EmailMergeValues/{EmailMergeValueID}"
            ''' <summary> client email merge values range update</summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/EmailMergeValues"
        End Structure

        Partial Public Structure World

            ''' <summary> world email merge values </summary>
            Public Const [List] As String = "EmailMergeValues"
            ''' <summary> world email merge values </summary>
            Public Const Item As String = "EmailMergeValues/{EmailMergeValueID}"

        End Structure

    End Structure

    ''' <summary> email templates </summary>
    Partial Public Structure EmailTemplates

        Partial Public Structure Client

            ''' <summary> list client email Templates </summary>
            Public Const [List] As String = "Clients/{ClientID}/EmailTemplates"
            ''' <summary> client email Templates </summary>
            Public Const Item As String = "Clients/{ClientID}/EmailTemplates/{EmailTemplateID}"

            ''' <summary> client email Templates </summary>
            Public Const Add As String = "Clients/{ClientID}/EmailTemplates"
            ''' <summary> client email Templates range add </summary>
            Public Const AddRange As String = "Clients/{ClientID}/EmailTemplates/AddRange"

            ''' <summary> copy a client email Template locale </summary>
            Public Const CopyLocale As String = "Clients/{FromClientID}/FromEmailTemplate/{FromEmailTemplateID}/FromLocale/{FromLocale}/ToClient/{ToClientID}/ToEmailTemplate/{ToEmailTemplateID}/ToLocale/{ToLocale}"

            ''' <summary> client email Templates </summary>
            Public Const Delete As String = "Clients/{ClientID}/EmailTemplates/{EmailTemplateID}"
            ''' <summary> client email Templates range delete </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/EmailTemplates/DeleteRange"

            ''' <summary> client email Templates </summary>
            Public Const Update As String = "Clients/{ClientID}/EmailTemplates/{EmailTemplateID}"
            ''' <summary> client email Templates range update</summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/EmailTemplates"
        End Structure

        Partial Public Structure World

            ''' <summary>World Email Templates </summary>
            Public Const [List] As String = "EmailTemplates"
            ''' <summary> World Email Templates </summary>
            Public Const Item As String = "EmailTemplates/{EmailTemplateID}"

        End Structure

    End Structure
    Partial Public Structure GradeScales
        Partial Public Structure Account

            ''' <summary>
            ''' Add and List share the collection path, and Delete, Item and Update share the path
            ''' ending in {GradeScaleID}. With ClientID 1, AccountID 2 and GradeScaleID 5, those
            ''' three resolve to Clients/1/Accounts/2/GradeScales/5.
            ''' </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales/{GradeScaleID}"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales/{GradeScaleID}"
            ''' <summary>
            ''' Exists keys on {GradeScaleName} instead of the ID and puts the literal Exists where
            ''' the ID would go. For the same client and account, a scale named Standard gives
            ''' Clients/1/Accounts/2/GradeScales/Exists/Standard.
            ''' </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales/Exists/{GradeScaleName}"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/GradeScales/{GradeScaleID}"

        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Client scope only lists grade scales; the single-scale members exist at account,
            ''' user and test scope.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/GradeScales"

        End Structure

        Partial Public Structure Test

            ''' <summary>
            ''' Test-scope grade scales need the whole prefix through Tests/{TestID}, and unlike
            ''' account and user scope this level has no Exists member. Add and List share the
            ''' collection path.
            ''' </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/GradeScales"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/GradeScales/{GradeScaleID}"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/GradeScales"
            ''' <summary>
            ''' Update and Delete hold the same text as Item, so with GradeScaleID 5 all three end
            ''' in Tests/{TestID}/GradeScales/5.
            ''' </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/GradeScales/{GradeScaleID}"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/GradeScales/{GradeScaleID}"

        End Structure

        Partial Public Structure User

            ''' <summary>
            ''' User scope repeats the account layout with Users/{UserID} inserted, including an
            ''' Exists keyed on {GradeScaleName}. With UserID 3 and GradeScaleID 5, Item ends in
            ''' Users/3/GradeScales/5.
            ''' </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales/{GradeScaleID}"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales/{GradeScaleID}"
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales/Exists/{GradeScaleName}"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/GradeScales/{GradeScaleID}"

        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' World list only, with no placeholders.
            ''' </summary>
            Public Const List As String = "GradeScales"
        End Structure


    End Structure
    Partial Public Structure Groups

        Partial Public Structure Account
            ''' <summary>
            ''' Query is the separate GroupsQuery segment beside Groups. List, Add and UpdateRange
            ''' below all hold the bare Groups path, so UpdateRange has no literal suffix the way
            ''' AddRange and DeleteRange do.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/GroupsQuery"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups"
            ''' <summary>
            ''' Item, Delete and Update share the path ending in {GroupID}. With ClientID 1,
            ''' AccountID 2 and GroupID 11 it resolves to Clients/1/Accounts/2/Groups/11.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/{GroupID}"

            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups"
            ''' <summary>
            ''' AddRange and DeleteRange put literal segments in the {GroupID} position.
            ''' </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/AddRange"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/{GroupID}"
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/DeleteRange"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/{GroupID}"
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups"
            ''' <summary>
            ''' Exists and LookUp key on {GroupName} rather than {GroupID}, each under its own
            ''' literal segment. After the account prefix, a group named Staff gives
            ''' Groups/Exists/Staff and Groups/LookUp/Staff.
            ''' </summary>
            Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/Exists/{GroupName}"
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/LookUp/{GroupName}"
            Partial Public Structure Permissions
                ''' <summary>
                ''' Permission links under one group. Add stops at Permissions and Delete adds
                ''' {PermissionID}, so with GroupID 11 and PermissionID 3, Delete ends in
                ''' Groups/11/Permissions/3.
                ''' </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/{GroupID}/Permissions"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Groups/{GroupID}/Permissions/{PermissionID}"
            End Structure

        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Client and world scope offer only Query and List for groups; the single-group
            ''' members exist only at account scope.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/GroupsQuery"
            Public Const [List] As String = "Clients/{ClientID}/Groups"

        End Structure

        Partial Public Structure World

            ''' <summary>
            ''' World Query and List carry no placeholders.
            ''' </summary>
            Public Const Query As String = "GroupsQuery"
            Public Const [List] As String = "Groups"

        End Structure

    End Structure

    Partial Public Structure Health

        Partial Public Structure World
            Public Const Root As String = ""
            ''' <summary>
            ''' Alive is the single fixed segment Health, and Utilization adds {ResourceID} beneath
            ''' it, so ResourceID 3 gives Health/3.
            ''' </summary>
            Public Const [Alive] As String = "Health"
            Public Const Version As String = "Version"
            Public Const Utilization As String = "Health/{ResourceID}"

            Partial Public Structure Channels
                Public Const Item As String = "Health.Channels.Item"
                ''' <summary>
                ''' Health/Channels and Health/Queues use literal second segments in the position
                ''' Utilization fills with {ResourceID}. The queue Item below adds {QueueID} as a
                ''' third segment.
                ''' </summary>
                Public Const List As String = "Health/Channels"

            End Structure

            Partial Public Structure Modules

                ''' <summary> module version </summary>
                Public Const Version As String = "Version/{ModuleName}"

            End Structure


            Partial Public Structure Queues

                ''' <summary> queue utilization </summary>
                Public Const Item As String = "Health/Queues/{QueueID}"

                ''' <summary> work queues </summary>
                Public Const List As String = "Health/Queues"

            End Structure

        End Structure

    End Structure

    Partial Public Structure ImageHistory

        Partial Public Structure Account
            ''' <summary>
            ''' Each scope of ImageHistory has the same six members. Query uses a separate
            ''' ImageHistoryQuery segment, Add and List share the collection path, and Delete, Item
            ''' and Update share the path ending in {ImageHistoryID}.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistoryQuery"

            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistory"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistory/{ImageHistoryID}"
            ''' <summary>
            ''' With ClientID 1, AccountID 2 and ImageHistoryID 30 this resolves to
            ''' Clients/1/Accounts/2/ImageHistory/30, as do Delete and Update.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistory/{ImageHistoryID}"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistory"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/ImageHistory/{ImageHistoryID}"

        End Structure

        Partial Public Structure Client
            ''' <summary>
            ''' Client scope drops the Accounts/{AccountID} segments and otherwise matches account
            ''' scope member for member, so ClientID 1 and ImageHistoryID 30 give
            ''' Clients/1/ImageHistory/30.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/ImageHistoryQuery"

            Public Const Add As String = "Clients/{ClientID}/ImageHistory"
            Public Const Delete As String = "Clients/{ClientID}/ImageHistory/{ImageHistoryID}"
            Public Const Item As String = "Clients/{ClientID}/ImageHistory/{ImageHistoryID}"
            Public Const List As String = "Clients/{ClientID}/ImageHistory"
            Public Const Update As String = "Clients/{ClientID}/ImageHistory/{ImageHistoryID}"

        End Structure

        Partial Public Structure User
            ''' <summary>
            ''' User scope inserts Users/{UserID} after the account segments and keeps the same six
            ''' members.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistoryQuery"

            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistory"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistory/{ImageHistoryID}"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistory/{ImageHistoryID}"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistory"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ImageHistory/{ImageHistoryID}"

        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' World scope has no placeholder apart from {ImageHistoryID}; for ID 30, Item, Delete
            ''' and Update all resolve to ImageHistory/30.
            ''' </summary>
            Public Const Query As String = "ImageHistoryQuery"

            Public Const Add As String = "ImageHistory"
            Public Const Delete As String = "ImageHistory/{ImageHistoryID}"
            Public Const Item As String = "ImageHistory/{ImageHistoryID}"
            Public Const List As String = "ImageHistory"
            Public Const Update As String = "ImageHistory/{ImageHistoryID}"

        End Structure

    End Structure

    Partial Public Structure Locations
        Partial Public Structure World

            ''' <summary>
            ''' The Locations group has only a World scope. List and Add share Locations, and Item,
            ''' Delete and Update share Locations/{LocationID}, so LocationID 8 gives Locations/8.
            ''' </summary>
            Public Const List As String = "Locations"
            Public Const Item As String = "Locations/{LocationID}"

            Public Const Add As String = "Locations"
            Public Const Delete As String = "Locations/{LocationID}"
            Public Const Update As String = "Locations/{LocationID}"

        End Structure

    End Structure

    Partial Public Structure Messages

        Partial Public Structure Account

            ''' <summary>
            ''' Every message scope has Query, List, Item, ItemRange, Update and Complete, and user
            ''' scope alone adds Add. Query is the separate MessagesQuery segment beside Messages.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/MessagesQuery"
            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Messages"
            ''' <summary>
            ''' Item and Update share the path ending in {MessageID}. Complete appends a literal
            ''' segment to it, so MessageID 55 gives Messages/55/Complete after the account prefix.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Messages/{MessageID}"
            ''' <summary>
            ''' ItemRange puts the literal GetRange where Item puts {MessageID}, so its path names
            ''' no single message.
            ''' </summary>
            Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Messages/GetRange"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Messages/{MessageID}"
            Public Const Complete As String = "Clients/{ClientID}/Accounts/{AccountID}/Messages/{MessageID}/Complete"

        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Client scope drops the account segments but keeps the same six members. With
            ''' ClientID 1 and MessageID 55, Complete resolves to Clients/1/Messages/55/Complete.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/MessagesQuery"
            Public Const [List] As String = "Clients/{ClientID}/Messages"
            Public Const Item As String = "Clients/{ClientID}/Messages/{MessageID}"
            Public Const ItemRange As String = "Clients/{ClientID}/Messages/GetRange"
            Public Const Update As String = "Clients/{ClientID}/Messages/{MessageID}"
            Public Const Complete As String = "Clients/{ClientID}/Messages/{MessageID}/Complete"

        End Structure

        Partial Public Structure User

            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/MessagesQuery"
            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages/{MessageID}"
            Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages/GetRange"
            ''' <summary>
            ''' Add shares its text with List, and it is the only Add among the four message scopes.
            ''' </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages/{MessageID}"
            Public Const Complete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Messages/{MessageID}/Complete"

        End Structure

        Partial Public Structure World

            ''' <summary>
            ''' World message paths carry no tenant segments, and Messages/GetRange sits in the
            ''' segment where Item places {MessageID}.
            ''' </summary>
            Public Const Query As String = "MessagesQuery"
            Public Const [List] As String = "Messages"
            Public Const Item As String = "Messages/{MessageID}"
            Public Const ItemRange As String = "Messages/GetRange"
            Public Const Update As String = "Messages/{MessageID}"
            ''' <summary>
            ''' With MessageID 55 this resolves to Messages/55/Complete.
            ''' </summary>
            Public Const Complete As String = "Messages/{MessageID}/Complete"

        End Structure

    End Structure
    Partial Public Structure Modules
        Partial Public Structure Account
            ''' <summary>
            ''' Account scope only lists modules; the single-module members are at world scope. With
            ''' ClientID 1 and AccountID 2 this resolves to Clients/1/Accounts/2/Modules.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Modules"
        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' List and Add share Modules, and Item, Delete and Update share Modules/{ModuleID}, so
            ''' ModuleID 6 gives Modules/6 for all three.
            ''' </summary>
            Public Const List As String = "Modules"
            Public Const Item As String = "Modules/{ModuleID}"

            Public Const Add As String = "Modules"
            Public Const Delete As String = "Modules/{ModuleID}"
            Public Const Update As String = "Modules/{ModuleID}"
            ''' <summary>
            ''' Exists keys on {Name}, not {ModuleID}. A module named Scoring gives
            ''' Modules/Exists/Scoring, with Exists in the segment where Item holds the ID.
            ''' </summary>
            Public Const [Exists] As String = "Modules/Exists/{Name}"

        End Structure

    End Structure

    Partial Public Structure Notifications
        Partial Public Structure World
            ''' <summary>
            ''' Add and AddRange have no placeholders, and AddRange appends a literal segment to the
            ''' Add path.
            ''' </summary>
            Public Const Add As String = "Notifications"
            Public Const AddRange As String = "Notifications/AddRange"

            ''' <summary>
            ''' Although grouped under World, StatusChange carries client, account and user
            ''' placeholders, so all three values are needed. With ClientID 1, AccountID 2 and
            ''' UserID 3 it resolves to Clients/1/Accounts/2/Users/3/Notifications/StatusChange.
            ''' </summary>
            Public Const StatusChange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Notifications/StatusChange"

            ''' <summary> needs to be renamed, these notifications are actually for event log changes </summary>
            Public Const ProcessHistory As String = "Notifications/ProcessHistory"
        End Structure

    End Structure

    Partial Public Structure OAuth2

        Partial Public Structure World
            ''' <summary>
            ''' Token and Logoff are fixed paths under OAuth2 with no placeholders, so they need no
            ''' values filled in before use.
            ''' </summary>
            Public Const Token As String = "OAuth2/Token"
            Public Const Logoff As String = "OAuth2/Logoff"
        End Structure

    End Structure

    Partial Public Structure Permissions
        Partial Public Structure World


            ''' <summary>
            ''' CurrentPermissions is a fixed top-level path with no placeholder, so its path names
            ''' no particular user or permission.
            ''' </summary>
            Public Const CurrentPermissions As String = "CurrentPermissions"
            ''' <summary>
            ''' Query uses its own PermissionsQuery segment. List, Add and Update share Permissions,
            ''' and Item and Delete share Permissions/{PermissionID}.
            ''' </summary>
            Public Const Query As String = "PermissionsQuery"
            Public Const List As String = "Permissions"
            Public Const Item As String = "Permissions/{PermissionID}"

            ''' <summary>
            ''' ClientAccessPolicy.xml and CrossDomain.xml are route texts ending in a file name,
            ''' with no placeholders and no Permissions prefix.
            ''' </summary>
            Public Const ClientAccessPolicy As String = "ClientAccessPolicy.xml"
            Public Const CrossDomain As String = "CrossDomain.xml"


            Public Const Add As String = "Permissions"
            ''' <summary>
            ''' AddRange, DeleteRange and UpdateRange each put a literal segment where Item puts
            ''' {PermissionID}. PermissionID 3 gives Permissions/3, while DeleteRange gives
            ''' Permissions/DeleteRange.
            ''' </summary>
            Public Const AddRange As String = "Permissions/AddRange"
            Public Const Delete As String = "Permissions/{PermissionID}"
            Public Const DeleteRange As String = "Permissions/DeleteRange"
            ''' <summary>
            ''' Update has no {PermissionID}, so it shares its text with List and Add and names no
            ''' single permission.
            ''' </summary>
            Public Const Update As String = "Permissions"
            Public Const UpdateRange As String = "Permissions/UpdateRange"

        End Structure

    End Structure

    Partial Public Structure Plans

        Partial Public Structure Client
            ''' <summary>
            ''' Client scope offers Query and List. Query is the separate PlansQuery segment under
            ''' the client, so ClientID 1 gives Clients/1/PlansQuery.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/PlansQuery"
            Public Const List As String = "Clients/{ClientID}/Plans"
        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' List and Add share Plans, and Item, Delete and Update share Plans/{PlanID}, so
            ''' PlanID 2 gives Plans/2 for all three.
            ''' </summary>
            Public Const Query As String = "PlansQuery"
            Public Const List As String = "Plans"
            Public Const Item As String = "Plans/{PlanID}"
            Public Const Add As String = "Plans"
            Public Const Delete As String = "Plans/{PlanID}"
            Public Const Update As String = "Plans/{PlanID}"

            Partial Public Structure Clients
                ''' <summary>
                ''' Links plans to clients. With PlanID 2 and ClientID 8, Delete resolves to
                ''' Plans/2/Clients/8, and AddRange stops at Plans/2/Clients.
                ''' </summary>
                Public Const AddRange As String = "Plans/{PlanID}/Clients"
                Public Const Delete As String = "Plans/{PlanID}/Clients/{ClientID}"
            End Structure


            Partial Public Structure Modules
                ''' <summary>
                ''' Same pattern for modules. With PlanID 2 and ModuleID 6, Delete resolves to
                ''' Plans/2/Modules/6, and AddRange stops at Plans/2/Modules.
                ''' </summary>
                Public Const AddRange As String = "Plans/{PlanID}/Modules"
                Public Const Delete As String = "Plans/{PlanID}/Modules/{ModuleID}"
            End Structure


        End Structure


    End Structure

    Partial Public Structure Preferences

        Partial Public Structure Analysis
            Partial Public Structure Account
                ''' <summary>
                ''' Item adds {PreferenceID} to the analysis preferences path, while List and Update
                ''' share the path without it, so Update names no single preference. PreferenceID 4
                ''' gives Analysis/Preferences/4 after the account prefix.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/Preferences/{PreferenceID}"
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/Preferences"
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/Preferences"
            End Structure

            Partial Public Structure Client
                ''' <summary>
                ''' Client scope repeats the account layout with the Accounts/{AccountID} segments
                ''' removed.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Analysis/Preferences/{PreferenceID}"
                Public Const List As String = "Clients/{ClientID}/Analysis/Preferences"
                Public Const Update As String = "Clients/{ClientID}/Analysis/Preferences"
            End Structure

            Partial Public Structure File

                Partial Public Structure Account

                    ''' <summary>
                    ''' Preference files take no file ID. Item, Add and Delete hold the same
                    ''' PreferencesFile path, and the scope placeholders are its only keys.
                    ''' </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/PreferencesFile"
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/PreferencesFile"
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Analysis/PreferencesFile"
                End Structure

                Partial Public Structure Client

                    ''' <summary>
                    ''' Client-scope file paths drop the account segments and otherwise match the
                    ''' account ones, again with one text for all three members.
                    ''' </summary>
                    Public Const Item As String = "Clients/{ClientID}/Analysis/PreferencesFile"
                    Public Const Add As String = "Clients/{ClientID}/Analysis/PreferencesFile"
                    Public Const Delete As String = "Clients/{ClientID}/Analysis/PreferencesFile"
                End Structure

                Partial Public Structure User

                    ''' <summary>
                    ''' User scope adds Users/{UserID}, and Item, Add and Delete again share one
                    ''' text.
                    ''' </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/PreferencesFile"
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/PreferencesFile"
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/PreferencesFile"
                End Structure

                Partial Public Structure World

                    ''' <summary>
                    ''' World scope has Item and Add only, both on Analysis/PreferencesFile with no
                    ''' placeholders, and there is no world Delete.
                    ''' </summary>
                    Public Const Item As String = "Analysis/PreferencesFile"
                    Public Const Add As String = "Analysis/PreferencesFile"

                End Structure

            End Structure


            Partial Public Structure User
                ''' <summary>
                ''' Item ends in {PreferenceID}, and List and Update share the path before it. With
                ''' UserID 3 and PreferenceID 4, Item ends in Users/3/Analysis/Preferences/4.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/Preferences/{PreferenceID}"
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/Preferences"
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Analysis/Preferences"
            End Structure

            Partial Public Structure World
                ''' <summary>
                ''' World analysis preferences carry no tenant segments. With PreferenceID 4, Item
                ''' resolves to Analysis/Preferences/4, and List and Update both resolve to
                ''' Analysis/Preferences.
                ''' </summary>
                Public Const Item As String = "Analysis/Preferences/{PreferenceID}"
                Public Const List As String = "Analysis/Preferences"
                Public Const Update As String = "Analysis/Preferences"

            End Structure

        End Structure
        Partial Public Structure [Reports]
            ''' <summary> all preferences by report ID </summary>
            Public Const [ReportPreferences] As String = "ReportPreferences/By-Report/{ReportID}"

            Partial Public Structure [Account]
                ''' <summary>
                ''' List and Update share one path keyed by {ReportID}. With ClientID 1, AccountID 2
                ''' and ReportID 12 it resolves to Clients/1/Accounts/2/Reports/12/Preferences.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Reports/{ReportID}/Preferences"
                Public Const [Update] As String = "Clients/{ClientID}/Accounts/{AccountID}/Reports/{ReportID}/Preferences"
            End Structure

            Partial Public Structure [Client]
                ''' <summary>
                ''' Client scope drops the account segments, and List and Update again share text.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Reports/{ReportID}/Preferences"
                Public Const [Update] As String = "Clients/{ClientID}/Reports/{ReportID}/Preferences"
            End Structure

            Partial Public Structure [User]
                ''' <summary>
                ''' User scope inserts Users/{UserID}, and List and Update share text.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Reports/{ReportID}/Preferences"
                Public Const [Update] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Reports/{ReportID}/Preferences"
            End Structure

            Partial Public Structure World
                ''' <summary>
                ''' World scope keeps only the report segments, so with ReportID 12 both members
                ''' resolve to Reports/12/Preferences.
                ''' </summary>
                Public Const List As String = "Reports/{ReportID}/Preferences"
                Public Const [Update] As String = "Reports/{ReportID}/Preferences"
            End Structure
        End Structure

        Partial Public Structure User
            ''' <summary> user preferences </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences"
            ''' <summary> user preferences </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences/{PreferenceID}"

            ''' <summary> user preferences </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences"
            ''' <summary> user preferences </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences/AddRange"
            ''' <summary> user preferences </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences/{PreferenceID}"
            ''' <summary> user preferences </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences/DeleteRange"

            ''' <summary> user preferences </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Preferences"
            Partial Public Structure Categories
                ''' <summary>
                ''' Category preferences use {PreferenceCategory} and, for Item, {PreferenceName}
                ''' instead of an ID. With UserID 3, category Display and name Theme, Item ends in
                ''' Users/3/Categories/Display/Preferences/Theme.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Categories/{PreferenceCategory}/Preferences"
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Categories/{PreferenceCategory}/Preferences/{PreferenceName}"
            End Structure

        End Structure


    End Structure

    Partial Public Structure Properties

        Partial Public Structure Account

            ''' <summary> account properties </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties"
            ''' <summary> account properties </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties/{PropertyName}"

            ''' <summary> account properties </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties"

            ''' <summary> account properties </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties/AddRange"

            ''' <summary> account properties </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties/{PropertyName}"

            ''' <summary> account properties </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties/DeleteRange"

            ''' <summary> account properties </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Properties"

            Partial Public Structure School

                ''' <summary> School properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties"
                ''' <summary> School properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties/{PropertyName}"

                ''' <summary> School properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties"

                ''' <summary> School properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties/AddRange"

                ''' <summary> School properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties/{PropertyName}"

                ''' <summary> School properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties/DeleteRange"

                ''' <summary> School properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}/Properties"

            End Structure

            Partial Public Structure Student

                ''' <summary> Student properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties"
                ''' <summary> Student properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties/{PropertyName}"

                ''' <summary> Student properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties"

                ''' <summary> Student properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties/AddRange"

                ''' <summary> Student properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties/{PropertyName}"

                ''' <summary> Student properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties/DeleteRange"

                ''' <summary> Student properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}/Properties"

            End Structure

            Partial Public Structure Term

                ''' <summary> term properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties"
                ''' <summary> term properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties/{PropertyName}"

                ''' <summary> term properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties"

                ''' <summary> term properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties/AddRange"

                ''' <summary> term properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties/{PropertyName}"

                ''' <summary> term properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties/DeleteRange"

                ''' <summary> term properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Properties"

            End Structure

        End Structure

        Partial Public Structure Client

            ''' <summary> client properties </summary>
            Public Const List As String = "Clients/{ClientID}/Properties"
            ''' <summary> client properties </summary>
            Public Const Item As String = "Clients/{ClientID}/Properties/{PropertyName}"

            ''' <summary> client properties </summary>
            Public Const Add As String = "Clients/{ClientID}/Properties"

            ''' <summary> client properties </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Properties/AddRange"

            ''' <summary> client properties </summary>
            Public Const Delete As String = "Clients/{ClientID}/Properties/{PropertyName}"

            ''' <summary> client properties </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Properties/DeleteRange"

            ''' <summary> client properties </summary>
            Public Const Update As String = "Clients/{ClientID}/Properties"

        End Structure

        Partial Public Structure Plan

            ''' <summary> plan properties </summary>
            Public Const List As String = "Plans/{PlanID}/Properties"
            ''' <summary> plan properties </summary>
            Public Const Item As String = "Plans/{PlanID}/Properties/{PropertyName}"

            ''' <summary> plan properties </summary>
            Public Const Add As String = "Plans/{PlanID}/Properties"

            ''' <summary> plan properties </summary>
            Public Const AddRange As String = "Plans/{PlanID}/Properties/AddRange"

            ''' <summary> plan properties </summary>
            Public Const Delete As String = "Plans/{PlanID}/Properties/{PropertyName}"

            ''' <summary> plan properties </summary>
            Public Const DeleteRange As String = "Plans/{PlanID}/Properties/DeleteRange"

            ''' <summary> plan properties </summary>
            Public Const Update As String = "Plans/{PlanID}/Properties"

        End Structure

        Partial Public Structure Test
            Partial Public Structure Respondent
                ''' <summary> test respondent properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties"
                ''' <summary> test respondent properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties/{PropertyName}"

                ''' <summary> test respondent properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties"

                ''' <summary> test respondent properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties/AddRange"

                ''' <summary> test respondent properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties/{PropertyName}"

                ''' <summary> test respondent properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties/DeleteRange"

                ''' <summary> test respondent properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Properties"
            End Structure

        End Structure

        Partial Public Structure User

            ''' <summary> user properties </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties"
            ''' <summary> user properties </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties/{PropertyName}"

            ''' <summary> user properties </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties"

            ''' <summary> user properties </summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties/AddRange"

            ''' <summary> user properties </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties/{PropertyName}"

            ''' <summary> user properties </summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties/DeleteRange"

            ''' <summary> user properties </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Properties"

            Partial Public Structure [Class]

                ''' <summary> class properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties"
                ''' <summary> class properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties/{PropertyName}"

                ''' <summary> class properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties"

                ''' <summary> class properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties/AddRange"

                ''' <summary> class properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties/{PropertyName}"

                ''' <summary> class properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties/DeleteRange"

                ''' <summary> class properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Properties"

            End Structure

            Partial Public Structure Test

                ''' <summary> test properties </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties"
                ''' <summary> test properties </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties/{PropertyName}"

                ''' <summary> test properties </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties"

                ''' <summary> test properties </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties/AddRange"

                ''' <summary> test properties </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties/{PropertyName}"

                ''' <summary> test properties </summary>
                Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties/DeleteRange"

                ''' <summary> test properties </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Properties"

            End Structure

        End Structure

        Partial Public Structure World

            Partial Public Structure Application

                ''' <summary> Application properties </summary>
                Public Const List As String = "Applications/{ApplicationID}/Properties"
                ''' <summary> Application properties </summary>
                Public Const Item As String = "Applications/{ApplicationID}/Properties/{PropertyName}"

                ''' <summary> Application properties </summary>
                Public Const Add As String = "Applications/{ApplicationID}/Properties"

                ''' <summary> Application properties </summary>
                Public Const AddRange As String = "Applications/{ApplicationID}/Properties/AddRange"

                ''' <summary> Application properties </summary>
                Public Const Delete As String = "Applications/{ApplicationID}/Properties/{PropertyName}"

                ''' <summary> Application properties </summary>
                Public Const DeleteRange As String = "Applications/{ApplicationID}/Properties/DeleteRange"

                ''' <summary> Application properties </summary>
                Public Const Update As String = "Applications/{ApplicationID}/Properties"
            End Structure


        End Structure


    End Structure

    Partial Public Structure Questions

        Partial Public Structure User
            Partial Public Structure Data
                ''' <summary> data questions </summary>
                Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/DataQuestions"
                ''' <summary> data range update </summary>
                Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/DataQuestions"

                Partial Public Structure Respondent
                    ''' <summary> respondent data questions</summary>
                    Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/DataQuestions"

                End Structure

            End Structure

            Partial Public Structure FieldOffsets
                Partial Public Structure Respondent
                    ''' <summary> respondent field offsets</summary>
                    Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/FieldOffsets"
                End Structure

            End Structure

            Partial Public Structure Pages
                Partial Public Structure Respondent
                    ''' <summary> respondent pages</summary>
                    Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Pages"
                End Structure
            End Structure

            Partial Public Structure Template
                ''' <summary> template questions</summary>
                Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/TemplateQuestions"
            End Structure

        End Structure

    End Structure

    Partial Public Structure [Reports]

        Partial Public Structure [Account]
            ''' <summary>
            ''' Query is the separate ReportsQuery segment beside Reports, and Item adds {ReportID}
            ''' to the List path. With ClientID 1, AccountID 2 and ReportID 12, Item resolves to
            ''' Clients/1/Accounts/2/Reports/12.
            ''' </summary>
            Public Const [Query] As String = "Clients/{ClientID}/Accounts/{AccountID}/ReportsQuery"

            Public Const [List] As String = "Clients/{ClientID}/Accounts/{AccountID}/Reports"
            Public Const [Item] As String = "Clients/{ClientID}/Accounts/{AccountID}/Reports/{ReportID}"

        End Structure

        Partial Public Structure [World]
            ''' <summary>
            ''' World reports drop all tenant segments, so with ReportID 12 Item resolves to
            ''' Reports/12.
            ''' </summary>
            Public Const [Query] As String = "ReportsQuery"

            Public Const [List] As String = "Reports"
            Public Const [Item] As String = "Reports/{ReportID}"
        End Structure

    End Structure

    Partial Public Structure Resources

        Partial Public Structure Account
            ''' <summary>
            ''' Resources offer only List at each scope, and the scopes differ only in how many
            ''' tenant segments precede Resources.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Resources"

        End Structure

        Partial Public Structure Client
            Public Const List As String = "Clients/{ClientID}/Resources"
        End Structure

        Partial Public Structure [User]
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Resources"

        End Structure

        Partial Public Structure World

            Public Const List As String = "Resources"

            Partial Public Structure Types

                ''' <summary>
                ''' Types is a literal second segment under Resources and takes no placeholder.
                ''' </summary>
                Public Const List As String = "Resources/Types"

            End Structure

        End Structure

    End Structure

    Partial Public Structure Responses

        Partial Public Structure User

            ''' <summary>
            ''' Item addresses one response by {RespondentID} and {QuestionID}. Update below stops
            ''' at the test and ends in the singular Response, so its path names neither a
            ''' respondent nor a question. Respondent.Update holds the same text as this Item.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/Response"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Response"
            ''' <summary> responses range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Responses"



            Partial Public Structure CommentImage

                ''' <summary>
                ''' Comment image paths match the deprecated Students variant, with
                ''' Respondents/{RespondentID} in place of Students/{StudentID}. Item takes
                ''' {PageNumber}, so PageNumber 2 ends in CommentImage/2, while ItemRange ends in
                ''' CommentImages.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/CommentImage/{PageNumber}"
                Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/CommentImages"
                ''' <summary>
                ''' Data uses CommentImageInfo and DataRange uses CommentImagesInfo in place of the
                ''' image segments, with the same page rule as Item and ItemRange.
                ''' </summary>
                Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/CommentImageInfo/{PageNumber}"
                Public Const DataRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/CommentImagesInfo"


            End Structure

            Partial Public Structure Image

                ''' <summary>
                ''' No page number follows Image or ImageInfo, so the question ID is the last key.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/Image"
                Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/ImageInfo"

            End Structure

            Partial Public Structure Question

                ''' <summary>
                ''' Question List puts {QuestionID} directly after Responses, so with QuestionID 9
                ''' it ends in Tests/{TestID}/Responses/9. The plural Questions List below uses the
                ''' literal Questions/Responses instead.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Responses/{QuestionID}"

            End Structure

            Partial Public Structure Questions

                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Questions/Responses"

            End Structure


            Partial Public Structure Respondent

                ''' <summary>
                ''' List ends in Responses under one respondent, and Update holds the same text as
                ''' User.Item above.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Responses"
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Questions/{QuestionID}/Response"

            End Structure

            Partial Public Structure Respondents

                ''' <summary>
                ''' The plural Respondents List uses the literal Responses where Respondent List
                ''' puts {RespondentID}.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/Responses"

            End Structure
            Partial Public Structure WriteIns
                ''' <summary> Test Write-In Answers</summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/WriteIns"

            End Structure
        End Structure

    End Structure

    Partial Public Structure Schools

        Partial Public Structure Account
            ''' <summary>
            ''' Query is the separate SchoolsQuery segment beside the Schools collection, so with
            ''' ClientID 1 and AccountID 2 it resolves to Clients/1/Accounts/2/SchoolsQuery.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/SchoolsQuery"

            ''' <summary>
            ''' List and Add share Schools, and Item, Delete and Update share Schools/{SchoolID}.
            ''' ItemRange, AddRange, DeleteRange and LookUp put literal segments in the {SchoolID}
            ''' position, and UpdateRange uses a separate UpdateSchools segment.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools"

            ''' <summary> schools by range </summary>
            Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/GetRange"

            ''' <summary> schools by ID </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}"

            ''' <summary> schools add</summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools"

            ''' <summary> schools add range</summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/AddRange"

            ''' <summary> schools delete</summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}"

            ''' <summary> school delete range</summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/DeleteRange"

            ''' <summary> Schools update</summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/{SchoolID}"

            ''' <summary> schools range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/UpdateSchools"


            ''' <summary> schools look up </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Schools/LookUp/{SchoolName}"
        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Client and world scope offer List and a LookUp keyed by {SchoolName}, with no
            ''' single-school Item at these levels.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Schools"

            ''' <summary> schools look up </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Schools/LookUp/{SchoolName}"

        End Structure

        Partial Public Structure World
            ''' <summary>
            ''' World scope has no tenant segments; its LookUp with SchoolName North resolves to
            ''' Schools/LookUp/North.
            ''' </summary>
            Public Const List As String = "Schools"

            ''' <summary> schools look up </summary>
            Public Const LookUp As String = "Schools/LookUp/{SchoolName}"

        End Structure

    End Structure

    Partial Public Structure Sessions
        Partial Public Structure Account
            ''' <summary>
            ''' Sessions are listed at account, client, user and world scope, but only user and
            ''' world scope address one session by {SessionID}.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Sessions"
        End Structure

        Partial Public Structure Client
            Public Const List As String = "Clients/{ClientID}/Sessions"
        End Structure
        Partial Public Structure [User]
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Sessions"
            ''' <summary>
            ''' Item and Delete share this path; with UserID 3 and SessionID 20 it ends in
            ''' Users/3/Sessions/20.
            ''' </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Sessions/{SessionID}"

            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Sessions/{SessionID}"
            ''' <summary>
            ''' CurrentSession is a fixed top-level path with no placeholders, even though it is
            ''' declared under User.
            ''' </summary>
            Public Const CurrentSession As String = "CurrentSession"
        End Structure

        Partial Public Structure World
            Public Const List As String = "Sessions"
            ''' <summary>
            ''' With SessionID 20 this resolves to Sessions/20.
            ''' </summary>
            Public Const Item As String = "Sessions/{SessionID}"
        End Structure
    End Structure
    Partial Public Structure Students

        Partial Public Structure Account
            ''' <summary>
            ''' Query is the separate StudentsQuery segment beside the Students collection.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/StudentsQuery"

            ''' <summary>
            ''' List and Add share Students, and Item, Delete and Update share Students/{StudentID}.
            ''' ItemRange, AddRange, DeleteRange, Exists, LookUp and Preview put a literal segment
            ''' in the {StudentID} position. Exists and LookUp then key on {PublicID}, and
            ''' PreviewItem adds {MessageID} after Preview.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Students"

            ''' <summary> students by range </summary>
            Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/GetRange"

            ''' <summary> students by ID </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}"

            ''' <summary> students add</summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Students"

            ''' <summary> students add range</summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/AddRange"

            ''' <summary> students delete</summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}"

            ''' <summary> student delete range</summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/DeleteRange"

            ''' <summary> students update</summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/{StudentID}"

            ''' <summary> students range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/UpdateStudents"

            ''' <summary> students exist </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/Exists/{PublicID}"

            ''' <summary> students look up </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/LookUp/{PublicID}"

            ''' <summary> student preview </summary>
            Public Const Preview As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/Preview"

            ''' <summary> student preview by test message ID </summary>
            Public Const PreviewItem As String = "Clients/{ClientID}/Accounts/{AccountID}/Students/Preview/{MessageID}"
        End Structure

        Partial Public Structure Client
            ''' <summary>
            ''' Client and world scope only list students.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Students"
        End Structure

        Partial Public Structure World
            Public Const List As String = "Students"
        End Structure

    End Structure

    Partial Public Structure Subscriptions

        Partial Public Structure Account
            ''' <summary>
            ''' List and Add share the collection path, and Item, Delete and Update share the path
            ''' ending in {SubscriptionID}. ActiveSubscription is a separate segment with no ID, so
            ''' its path names no particular subscription.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/SubscriptionsQuery"
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions"
            Public Const ActiveSubscription As String = "Clients/{ClientID}/Accounts/{AccountID}/ActiveSubscription"
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions/{SubscriptionID}"
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions/{SubscriptionID}"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions/{SubscriptionID}"

            Partial Public Structure Modules
                ''' <summary>
                ''' Module links under one subscription. With SubscriptionID 4 and ModuleID 6,
                ''' Delete ends in Subscriptions/4/Modules/6, and AddRange stops at
                ''' Subscriptions/4/Modules.
                ''' </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions/{SubscriptionID}/Modules"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Subscriptions/{SubscriptionID}/Modules/{ModuleID}"
            End Structure


        End Structure
        Partial Public Structure Client
            ''' <summary>
            ''' Client and world scope offer only Query and List.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/SubscriptionsQuery"
            Public Const List As String = "Clients/{ClientID}/Subscriptions"
        End Structure

        Partial Public Structure World
            Public Const Query As String = "SubscriptionsQuery"
            Public Const List As String = "Subscriptions"
        End Structure

    End Structure

    Partial Public Structure TemplateInfo

        Partial Public Structure User
            ''' <summary> test template info </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/TemplateInfo"

        End Structure

    End Structure

    Partial Public Structure Templates

        Partial Public Structure World

            ''' <summary> template by ID </summary>
            Public Const Item As String = "Templates/{TemplateID}"

            ''' <summary> add template </summary>
            Public Const Add As String = "Templates"
            ''' <summary> delete template </summary>
            Public Const Delete As String = "Templates/{TemplateID}"
            ''' <summary> Url to check to see if a template exists</summary>
            Public Const [Exists] As String = "Templates/Exists/{TemplateID}"

            Partial Public Structure AnswerSheet
                ''' <summary> template answer sheets </summary>
                Public Const Item As String = "Templates/{TemplateID}/AnswerSheet"

                ''' <summary> answer sheet data </summary>
                Public Const Data As String = "Templates/{TemplateID}/AnswerSheetInfo"

                Partial Public Structure Page


                    ''' <summary> template answer sheet page by ID </summary>
                    Public Const Item As String = "Templates/{TemplateID}/AnswerSheet/Image/{PageID}"

                    ''' <summary> template answer sheet page data </summary>
                    Public Const Data As String = "Templates/{TemplateID}/AnswerSheet/ImageInfo/{PageID}"

                End Structure

            End Structure

            Partial Public Structure VirtualForm
                ''' <summary> template virtual form </summary>
                Public Const Item As String = "Templates/{TemplateID}/VirtualForm"
                ''' <summary> Url to check to see if a virtual form exists</summary>
                Public Const [Exists] As String = "Templates/Exists/{VirtualForm}"
            End Structure
        End Structure

    End Structure

    Partial Public Structure Terms

        Partial Public Structure Account
            ''' <summary>
            ''' Query is the separate TermsQuery segment. List and Add share Terms, and Item, Delete
            ''' and Update share Terms/{TermID}, which Archive extends, so TermID 5 gives
            ''' Terms/5/Archive.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/TermsQuery"

            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms"
            ''' <summary>
            ''' Current uses its own CurrentTerm segment with no {TermID}, so the path names no
            ''' particular term.
            ''' </summary>
            Public Const Current As String = "Clients/{ClientID}/Accounts/{AccountID}/CurrentTerm"

            ''' <summary> account term </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}"

            ''' <summary> terms add</summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms"

            ''' <summary> terms add range</summary>
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/AddRange"

            ''' <summary> terms archive</summary>
            Public Const Archive As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Archive"

            ''' <summary> terms delete</summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}"

            ''' <summary> terms delete range</summary>
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/DeleteRange"

            ''' <summary> terms update</summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}"

            ''' <summary> terms range update </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/UpdateTerms"

            ''' <summary> term name exists </summary>
            Public Const [Exists] As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/Exists/{TermName}"

            ''' <summary> find term by name </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/LookUp/{TermName}"

            Partial Public Structure Classes
                ''' <summary>
                ''' Classes of one term; with TermID 5 this ends in Terms/5/Classes. The Roster
                ''' member below names its placeholder {RosterTermID}, although it sits in the same
                ''' segment position as {TermID}.
                ''' </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{TermID}/Classes"
            End Structure

            Partial Public Structure Roster
                ''' <summary> term roster </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Terms/{RosterTermID}/Roster"
            End Structure

        End Structure

        Partial Public Structure Client

            ''' <summary>
            ''' Client and world scope only list terms.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Terms"

        End Structure

        ''' <summary> terms</summary>
        Partial Public Structure World

            Public Const List As String = "Terms"

        End Structure

    End Structure


    Partial Public Structure Tests
        Partial Public Structure Account

            ''' <summary> account tests </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/TestsQuery"
            ''' <summary> account tests </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Tests"

            ''' <summary> managed tests </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Tests/{TestID}"


            ''' <summary>
            ''' Respondents of one test at account scope, without user or class segments; with
            ''' TestID 7 it ends in Accounts/{AccountID}/Tests/7/Respondents.
            ''' </summary>
            Public Const Respondents As String = "Clients/{ClientID}/Accounts/{AccountID}/Tests/{TestID}/Respondents"

        End Structure

        Partial Public Structure AnswerKeys

            ''' <summary> blank answer key </summary>
            Public Const Blank As String = "Tests/{TestID}/BlankAnswerKey"
            ''' <summary> answer keys </summary>
            Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}"
            ''' <summary> update answer keys </summary>
            Public Const Update As String = "Tests/{TestID}/AnswerKeys"
            ''' <summary> delete answer keys </summary>
            Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}"
            ''' <summary> add answer keys </summary>
            Public Const Add As String = "Tests/{TestID}/AnswerKeys"

            Partial Public Structure Account
                ''' <summary> account answer keys </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/AnswerKeys"
            End Structure

            Partial Public Structure [Class]
                ''' <summary> class answer keys </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/AnswerKeys"
            End Structure

            Partial Public Structure [Client]
                ''' <summary> Client answer keys </summary>
                Public Const List As String = "Clients/{ClientID}/AnswerKeys"
            End Structure

            Partial Public Structure GradeScales
                ''' <summary> gradescales </summary>
                Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/GradeScales/{GradeScaleID}"
                ''' <summary> update gradescales </summary>
                Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/GradeScales"
                ''' <summary> delete gradescales </summary>
                Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/GradeScales/{GradeScaleID}"
                ''' <summary> add gradescales </summary>
                Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/GradeScales"
                ''' <summary> list gradescales </summary>
                Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/GradeScales"
            End Structure

            Partial Public Structure Objectives
                ''' <summary> Objectives </summary>
                Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Objectives/{ObjectiveID}"
                ''' <summary> update Objectives </summary>
                Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Objectives"
                ''' <summary> delete Objectives </summary>
                Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Objectives/{ObjectiveID}"
                ''' <summary> add Objectives </summary>
                Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Objectives"
                ''' <summary> list Objectives </summary>
                Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Objectives"
            End Structure

            Partial Public Structure Questions

                ''' <summary> Questions </summary>
                Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}"
                ''' <summary> update Questions </summary>
                Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions"
                ''' <summary> delete Questions </summary>
                Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}"
                ''' <summary> add Questions </summary>
                Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions"
                ''' <summary> list Questions </summary>
                Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions"

                Partial Public Structure Answers
                    ''' <summary> answers </summary>
                    Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/Answers/{AnswerID}"
                    ''' <summary> update answers </summary>
                    Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/Answers"
                    ''' <summary> delete answers </summary>
                    Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/Answers/{AnswerID}"
                    ''' <summary> add answers </summary>
                    Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/Answers"
                    ''' <summary> list answers </summary>
                    Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/Answers"
                End Structure

                Partial Public Structure CorrectAnswers
                    ''' <summary> correct answers </summary>
                    Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/CorrectAnswers/{CorrectAnswerID}"
                    ''' <summary> update correct answers </summary>
                    Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/CorrectAnswers"
                    ''' <summary> delete correct answers </summary>
                    Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/CorrectAnswers/{CorrectAnswerID}"
                    ''' <summary> add correct answers </summary>
                    Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/CorrectAnswers"
                    ''' <summary> list correct answers </summary>
                    Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Questions/{QuestionID}/CorrectAnswers"
                End Structure

            End Structure

            Partial Public Structure User

                ''' <summary> user answer keys </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/AnswerKeys"

            End Structure

            Partial Public Structure Versions

                ''' <summary> versions </summary>
                Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions/{VersionID}"
                ''' <summary> update versions </summary>
                Public Const Update As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions"
                ''' <summary> delete versions </summary>
                Public Const Delete As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions/{VersionID}"
                ''' <summary> add versions </summary>
                Public Const Add As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions"
                ''' <summary> list versions </summary>
                Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions"

                Partial Public Structure Questions
                    ''' <summary> versioned questions </summary>
                    Public Const Item As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions/{VersionID}/Questions/{QuestionID}"
                    ''' <summary> versioned questions </summary>
                    Public Const List As String = "Tests/{TestID}/AnswerKeys/{AnswerKeyID}/Versions/{VersionID}/Questions"
                End Structure

            End Structure

            Partial Public Structure World
                ''' <summary> answer keys </summary>
                Public Const List As String = "AnswerKeys"
            End Structure

        End Structure

        Partial Public Structure Client

            ''' <summary> client tests </summary>
            Public Const List As String = "Clients/{ClientID}/Tests"

        End Structure


        Partial Public Structure User

            ''' <summary>
            ''' Query sits beside the Tests collection as TestsQuery. List, Item and Respondents
            ''' omit the class segment, while Add, AddAdvanced, Delete and Update include
            ''' Classes/{ClassID}.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/TestsQuery"
            ''' <summary> user tests </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Tests"

            ''' <summary> managed tests </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Tests/{TestID}"
            ''' <summary>
            ''' With UserID 3 and TestID 7 this ends in Users/3/Tests/7/Respondents.
            ''' </summary>
            Public Const Respondents As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Tests/{TestID}/Respondents"

            ''' <summary> tests add </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests"


            ''' <summary>
            ''' AddAdvanced puts the literal Advanced where Delete and Update put {TestID}, so with
            ''' ClassID 40 it ends in Classes/40/Tests/Advanced.
            ''' </summary>
            Public Const AddAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/Advanced"

            ''' <summary> tests delete </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}"
            ''' <summary>
            ''' Update holds the same text as Delete and as Class.Item below.
            ''' </summary>
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}"

            ''' <summary> tests archive </summary>
            Public Const Archive As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Archive"

            ''' <summary> tests copy </summary>
            Public Const Copy As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Copy"


            ''' <summary> tests export </summary>
            Public Const Export As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Export"

            Partial Public Structure AnalysisData

                ''' <summary> test analysis data </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnalysisData"

                ''' <summary>
                ''' Email appends a literal segment to the AnalysisData path; with TestID 7 it ends
                ''' in Tests/7/AnalysisData/Email.
                ''' </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnalysisData/Email"

            End Structure

            Partial Public Structure AnalysisFile

                ''' <summary> get analysis file </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Analysis"

                ''' <summary>
                ''' The analysis file path ends in Analysis rather than AnalysisData, and Email
                ''' appends to it the same way, giving Tests/7/Analysis/Email for TestID 7.
                ''' </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Analysis/Email"

            End Structure


            Partial Public Structure AnswerSheets
                ''' <summary> answer sheets </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets/{MessageID}"
                ''' <summary> answer sheet upload </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets/Upload"
                ''' <summary> delete answer sheet </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets"
                ''' <summary> download answer sheet </summary>
                Public Const [Get] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets/Download"
                ''' <summary> answer sheets </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets"
                ''' <summary> email answer sheets </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets/Email"

                Partial Public Structure Students
                    ''' <summary> answer sheets </summary>
                    Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/AnswerSheets"
                End Structure
            End Structure

            Partial Public Structure [Class]

                ''' <summary>
                ''' Query is the separate TestsQuery segment after Classes/{ClassID}. List and Item
                ''' build on Classes/{ClassID}/Tests, and Respondents below appends to the Item
                ''' path.
                ''' </summary>
                Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/TestsQuery"


                ''' <summary> user class tests </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests"
                ''' <summary> managed tests </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}"

                ''' <summary>
                ''' With ClassID 40 and TestID 7 this ends in Classes/40/Tests/7/Respondents.
                ''' </summary>
                Public Const Respondents As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents"

            End Structure

            Partial Public Structure Data

                ''' <summary> test data </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data"

                ''' <summary> Add test data </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data"

                ''' <summary> Delete test data </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data"

                ''' <summary> update test data </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data"

                ''' <summary> email test data </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data/Email"

                Partial Public Structure Respondents

                    ''' <summary> respondent test data </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data/{RespondentID}"

                    ''' <summary> respondent delete data </summary>
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data/{RespondentID}"

                    ''' <summary> respondent delete data range</summary>
                    Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Data/DeleteRange"
                End Structure
            End Structure

            Partial Public Structure DeprecatedGrades
                Partial Public Structure Students

                    ''' <summary> test student grades </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/StudentGrades"

                    ''' <summary> test student grades range add </summary>
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/StudentGrades"

                End Structure

            End Structure

            Partial Public Structure DeprecatedImages

                ''' <summary> test images </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Images/{PageIndex}"
                ''' <summary> test images </summary>
                Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Images/Exists/{PageID}"
            End Structure

            Partial Public Structure Document
                ''' <summary> test document </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Document"
                ''' <summary> test document info </summary>
                Public Const ItemInfo As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/DocumentInfo"
                ''' <summary> test document add </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Document"
                ''' <summary> test document delete </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Document"
            End Structure

            Partial Public Structure Downloads

                Partial Public Structure Image
                    ''' <summary> add images range </summary>
                    Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Images/DownloadRange"
                End Structure

            End Structure

            Partial Public Structure ExceptionReport

                ''' <summary> test exception report </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionReport"
                ''' <summary> test exception report advanced </summary>
                Public Const ItemAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionReport"

                ''' <summary> test exception report email </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionReport/Email"

            End Structure

            Partial Public Structure ExceptionSummary


                ''' <summary> test exception summary </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionSummary"
                ''' <summary> test exception summary advanced</summary>
                Public Const ItemAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionSummary"


                ''' <summary> test exception summary count</summary>
                Public Const Count As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ExceptionSummary/Count"
            End Structure

            Partial Public Structure Exceptions

                ''' <summary> test exceptions </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Exceptions"
                ''' <summary> test exceptions advanced</summary>
                Public Const ItemAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Exceptions"

            End Structure


            Partial Public Structure GradeBook

                ''' <summary> test grade book</summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Gradebook"

                ''' <summary> email test grade book message</summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Gradebook/Email"

            End Structure
            Partial Public Structure Grades
                Partial Public Structure [Class]

                    ''' <summary> class test grades </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ClassGrades"

                    ''' <summary> class test grades range add </summary>
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ClassGrades"

                End Structure

                Partial Public Structure Respondents

                    ''' <summary> respondent test grades </summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/RespondentGrades"

                    ''' <summary> respondent test grades </summary>
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/RespondentGrades"

                End Structure


            End Structure

            Partial Public Structure Images

                ''' <summary>
                ''' List, AddRange and Delete all hold the bare Images path under the test, and
                ''' Exist appends a literal segment to it.
                ''' </summary>
                Public Const Exist As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Images/Exist"
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Images"
                ''' <summary> test images </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Images"
                ''' <summary> test images </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Images"

                ''' <summary> pre process test images </summary>
                Public Const PreProcess As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Preprocess"

                ''' <summary> process test images </summary>
                Public Const Process As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Process"
                ''' <summary>
                ''' ProcessAdvanced holds the same text as Process, so only the member name
                ''' separates them.
                ''' </summary>
                Public Const ProcessAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Process"

                ''' <summary> process test images </summary>
                Public Const ProcessBatch As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ProcessBatch"
                ''' <summary>
                ''' ProcessBatchAdvanced likewise repeats ProcessBatch's text.
                ''' </summary>
                Public Const ProcessBatchAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ProcessBatch"

                Partial Public Structure DeprecatedPages

                    ''' <summary> deprecated test images</summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Images/{PageID}"

                    ''' <summary> deprecated test images info</summary>
                    Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/ImageInfo/{PageID}"

                    ''' <summary> deprecated test images delete</summary>
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Students/{StudentID}/Images/{PageID}"


                End Structure

                Partial Public Structure Image

                    ''' <summary> respondent image add</summary>
                    Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Images/{ImageID}"

                    ''' <summary> respondent image get</summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Images/{ImageID}"

                    ''' <summary> respondent image info get</summary>
                    Public Const Data As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/ImageInfo/{ImageID}"

                    ''' <summary> respondent image delete</summary>
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Images/{ImageID}"

                    ''' <summary> respondent image exists</summary>
                    Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Images/Exists/{ImageID}"

                End Structure

                Partial Public Structure Respondents

                    Partial Public Structure Images
                        ''' <summary> respondent images batch delete</summary>
                        Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/ImagesDelete"
                        ''' <summary> respondent images list</summary>
                        Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/ImagesList"
                        ''' <summary> respondent images exist</summary>
                        Public Const Exist As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/ImagesExist"
                        ''' <summary> respondent images item</summary>
                        Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Respondents/{RespondentID}/Images"

                    End Structure

                End Structure

                Partial Public Structure Unrecognized

                    ''' <summary> test unrecognized images</summary>
                    Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/UnrecognizedImages/{UnrecognizedID}"
                    ''' <summary> test unrecognized images</summary>
                    Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/UnrecognizedImages/{UnrecognizedID}"
                    Partial Public Structure Data


                        ''' <summary> test unrecognized image data</summary>
                        Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized/{UnrecognizedID}"
                        ''' <summary> test unrecognized image data</summary>
                        Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized"
                        ''' <summary> test unrecognized image data</summary>
                        Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized/{UnrecognizedID}"

                        ''' <summary> test unrecognized image data range</summary>
                        Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized"
                        ''' <summary> test unrecognized image data delete</summary>
                        Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized/{UnrecognizedID}"
                        ''' <summary> test unrecognized image data delete range</summary>
                        Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Unrecognized/DeleteRange"

                    End Structure

                End Structure

            End Structure

            Partial Public Structure [Import]

                ''' <summary> import scantron score </summary>
                Public Const [ScantronScore] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/ScantronScore"

                ''' <summary> import test </summary>
                Public Const [Test] As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/TestImport"

            End Structure

            Partial Public Structure Key
                ''' <summary> test key </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Key"

                ''' <summary> new test key </summary>
                Public Const ItemBlank As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/NewKey"

                ''' <summary> test key add </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Key"

                ''' <summary> test key delete </summary>
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Key"

                ''' <summary> test key update </summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Key"

                Partial Public Structure Version
                    ''' <summary> test key version delete </summary>
                    Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Key/{VersionID}"
                End Structure
            End Structure

            Partial Public Structure NoClass

                ''' <summary>
                ''' NoClass.Item omits Classes/{ClassID} and has the same text as User.Item above.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Tests/{TestID}"

            End Structure

            Partial Public Structure NoUser

                ''' <summary>
                ''' NoUser.Item also omits Users/{UserID} and matches Account.Item's text.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Tests/{TestID}"

            End Structure

            Partial Public Structure Package

                ''' <summary>
                ''' Item and Add hold the same Package path, with no package ID.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Package"

                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Package"

            End Structure

            Partial Public Structure Reports
                ''' <summary> report </summary>
                Public Const Batch As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/ReportBatch/{BatchID}"


                ''' <summary> report </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Reports/{ReportID}"

                ''' <summary> report </summary>
                Public Const ItemRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Reports"

                ''' <summary> report </summary>
                Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Reports"

                ''' <summary> email report </summary>
                Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Reports/{ReportID}/Email"

                ''' <summary> email report </summary>
                Public Const EmailRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Reports/Email"

                Partial Public Structure Students
                    ''' <summary>
                    ''' Student report email sits under a StudentReports segment beside Reports
                    ''' rather than under Reports/{ReportID}.
                    ''' </summary>
                    Public Const Email As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/StudentReports/Email"

                End Structure

            End Structure

            Partial Public Structure Template

                ''' <summary>
                ''' Item and Add share one Template path with no template ID, so the test
                ''' placeholders are its only keys.
                ''' </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Template"

                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/Template"

            End Structure

            Partial Public Structure VirtualForm

                ''' <summary> Virtual Form </summary>
                Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/VirtualForm"
                ''' <summary> Virtual Form Update</summary>
                Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/VirtualForm"
                ''' <summary> Virtual Form Replace</summary>
                Public Const Replace As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Classes/{ClassID}/Tests/{TestID}/VirtualForm"

            End Structure

        End Structure

        Partial Public Structure World
            ''' <summary> managed tests </summary>
            Public Const List As String = "Tests"

            ''' <summary>
            ''' ProcessEmail is a fixed path with no placeholders. The AnswerKeys paths above, such
            ''' as Tests/{TestID}/AnswerKeys, put {TestID} in the segment it occupies.
            ''' </summary>
            Public Const ProcessEmail As String = "Tests/ProcessEmail"


        End Structure

    End Structure
    Partial Public Structure Themes

        Partial Public Structure Account

            ''' <summary> account themes </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Themes"
            ''' <summary> a theme record </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Themes/{ThemeID}"
            ''' <summary> theme exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/ThemeExists/{ThemeID}"
            ''' <summary> add a theme </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Themes/{ThemeID}"
            ''' <summary> add a theme via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Accounts/{AccountID}/Themes"
            ''' <summary> delete theme </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Themes/{ThemeID}"
        End Structure

        Partial Public Structure Client

            ''' <summary> client themes </summary>
            Public Const List As String = "Clients/{ClientID}/Themes"
            ''' <summary> a theme record </summary>
            Public Const Item As String = "Clients/{ClientID}/Themes/{ThemeID}"
            ''' <summary> theme exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/ThemeExists/{ThemeID}"
            ''' <summary> add a theme </summary>
            Public Const Add As String = "Clients/{ClientID}/Themes/{ThemeID}"
            ''' <summary> add a theme via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Themes"
            ''' <summary> delete theme </summary>
            Public Const Delete As String = "Clients/{ClientID}/Themes/{ThemeID}"

        End Structure

        Partial Public Structure User

            ''' <summary> user themes </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Themes"
            ''' <summary> a theme record </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Themes/{ThemeID}"
            ''' <summary> theme exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/ThemeExists/{ThemeID}"

            ''' <summary> add a theme </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Themes/{ThemeID}"

            ''' <summary> add a theme via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Themes"

            ''' <summary> delete theme </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Themes/{ThemeID}"
        End Structure

    End Structure

    ''' <summary> time zones </summary>
    Partial Public Structure TimeZones
        ''' <summary>
        ''' Time zones hang directly off Routes with no scope level, like Cultures; with TimeZoneID
        ''' 5, Item resolves to TimeZones/5.
        ''' </summary>
        Public Const Item As String = "TimeZones/{TimeZoneID}"
        Public Const List As String = "TimeZones"
    End Structure
    Partial Public Structure Translations

        Partial Public Structure Account

            ''' <summary> account translations </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Translations"
            ''' <summary> account theme translation </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Translations/{TranslationID}"
            ''' <summary> account theme translation exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/TranslationExists/{TranslationID}"
            ''' <summary> add a account theme translation </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Translations/{TranslationID}"
            ''' <summary> add a account theme translation via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Accounts/{AccountID}/Translations"
            ''' <summary> delete account theme translation </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Translations/{TranslationID}"

        End Structure


        Partial Public Structure Client

            ''' <summary> client translations </summary>
            Public Const List As String = "Clients/{ClientID}/Translations"
            ''' <summary> client theme translation </summary>
            Public Const Item As String = "Clients/{ClientID}/Translations/{TranslationID}"
            ''' <summary> client theme translation exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/TranslationExists/{TranslationID}"
            ''' <summary> add a client theme translation </summary>
            Public Const Add As String = "Clients/{ClientID}/Translations/{TranslationID}"
            ''' <summary> add a client theme translation via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Translations"
            ''' <summary> delete client theme translation </summary>
            Public Const Delete As String = "Clients/{ClientID}/Translations/{TranslationID}"

        End Structure

        Partial Public Structure User

            ''' <summary> user translations </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Translations"
            ''' <summary> user theme translation </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Translations/{TranslationID}"
            ''' <summary> user theme translation exists </summary>
            Public Const Exists As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/TranslationExists/{TranslationID}"
            ''' <summary> add a user theme translation </summary>
            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Translations/{TranslationID}"
            ''' <summary> add a user theme translation via file </summary>
            Public Const AddFile As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Translations"
            ''' <summary> delete user theme translation </summary>
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Translations/{TranslationID}"

        End Structure

        Partial Public Structure World

            ''' <summary> translations </summary>
            Public Const List As String = "Translations"
            ''' <summary> world theme translation </summary>
            Public Const Item As String = "Translations/{TranslationID}"
            ''' <summary> world theme translation exists </summary>
            Public Const Exists As String = "TranslationExists/{TranslationID}"
            ''' <summary> add a world theme translation </summary>
            Public Const Add As String = "Translations/{TranslationID}"
            ''' <summary> add a world theme translation via file </summary>
            Public Const AddFile As String = "Translations"
            ''' <summary> delete world theme translation </summary>
            Public Const Delete As String = "Translations/{TranslationID}"

        End Structure

    End Structure


    Partial Public Structure Users

        Partial Public Structure Account
            ''' <summary>
            ''' Query is the separate UsersQuery segment. Add and List share Users, and Item, Delete
            ''' and Update share Users/{UserID}. AddRange and DeleteRange use literal segments in
            ''' the {UserID} position.
            ''' </summary>
            Public Const Query As String = "Clients/{ClientID}/Accounts/{AccountID}/UsersQuery"
            ''' <summary> account users </summary>
            Public Const List As String = "Clients/{ClientID}/Accounts/{AccountID}/Users"

            ''' <summary> managed users </summary>
            Public Const Item As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}"


            Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users"
            Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/AddRange"
            Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}"
            Public Const DeleteRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/DeleteRange"
            Public Const Update As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}"
            ''' <summary>
            ''' UpdateRange uses UpdateUsers directly under the account instead of a path below
            ''' Users, as the class, school, student and term range updates do.
            ''' </summary>
            Public Const UpdateRange As String = "Clients/{ClientID}/Accounts/{AccountID}/UpdateUsers"
        End Structure


        Partial Public Structure Client
            ''' <summary> client users </summary>
            Public Const Query As String = "Clients/{ClientID}/UsersQuery"
            ''' <summary>
            ''' Client users are listed here, and GetTOS below is a client-level TermsOfService path
            ''' with no user segment.
            ''' </summary>
            Public Const List As String = "Clients/{ClientID}/Users"

            Public Const GetTOS As String = "Clients/{ClientID}/TermsOfService"

        End Structure

        Partial Public Structure User
            Partial Public Structure Groups
                ''' <summary>
                ''' Group membership of one user; with UserID 3 and GroupID 11, Delete ends in
                ''' Users/3/groups/11. The segment is spelled groups in lowercase here, unlike the
                ''' paths in the Groups group.
                ''' </summary>
                Public Const AddRange As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/groups"
                Public Const Delete As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/groups/{GroupID}"
            End Structure

            Partial Public Structure Images

                ''' <summary> route used to pre-process images </summary>
                Public Const PreProcess As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Images/Preprocess"
                ''' <summary> route used to process images </summary>
                Public Const Process As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Images/Process"

                ''' <summary> route used to process a user image advanced</summary>
                Public Const ProcessAdvanced As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Images/Process"

                ''' <summary> route used to add images </summary>
                Public Const Add As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/Images"
            End Structure

            ''' <summary> route used to test password </summary>
            Public Const VerifyPassword As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/PasswordCheck"

            ''' <summary>
            ''' AcceptTOS is the user-level counterpart of Client.GetTOS, ending in
            ''' AcceptTermsOfService under one user.
            ''' </summary>
            Public Const AcceptTOS As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/{UserID}/AcceptTermsOfService"

        End Structure


        Partial Public Structure World
            ''' <summary>
            ''' World Query and List carry no placeholders.
            ''' </summary>
            Public Const Query As String = "UsersQuery"
            Public Const List As String = "Users"
            ''' <summary>
            ''' Exists takes one {UsernameOrId} placeholder, so a single segment carries either kind
            ''' of key; with value alpha it resolves to Users/Exists/alpha.
            ''' </summary>
            Public Const Exists As String = "Users/Exists/{UsernameOrId}"

            ''' <summary>
            ''' Although declared under World, LookUp carries client and account placeholders and
            ''' keys on {UserName}.
            ''' </summary>
            Public Const LookUp As String = "Clients/{ClientID}/Accounts/{AccountID}/Users/LookUp/{UserName}"

        End Structure

    End Structure

    ''' <summary>
    ''' virtual applications
    ''' </summary>
    Partial Public Structure VA

        Partial Public Structure World

            ''' <summary>
            ''' creates a new VA in the world
            ''' </summary>
            Public Const Create As String = "VA/Create"

            ''' <summary>
            ''' lists all VAs
            ''' </summary>
            Public Const List As String = "VA/List"

            ''' <summary>
            ''' gets the VA
            ''' </summary>
            Public Const Item As String = "VA/Item/{ClientID}"

            ''' <summary>
            ''' converts a physical client to virtual and gets the VA
            ''' </summary>
            Public Const Convert As String = "VA/Convert/{ClientID}"

            ''' <summary>
            ''' push all VA data to the VA
            ''' </summary>
            Public Const Process As String = "VA/Process/{ClientID}"

            ''' <summary>
            ''' copies of all client data pushed into a VA
            ''' </summary>
            Public Const Data As String = "VA/Data/{ClientID}"

        End Structure

    End Structure

End Class
