''' <summary>
''' Every key is a Const String built from NameOf of the enclosing structure names and the
''' member name, joined by dots, outermost first. Renaming a structure or a constant therefore
''' changes the key text itself. Const values are copied into each assembly that reads them when
''' it is compiled, so after any change the server and the client must both be rebuilt against
''' the same copy. Otherwise they will send and expect different strings.
''' </summary>
Public NotInheritable Class RouteNames

    ''' <summary>
    ''' Keys under Account hold a three-part or deeper form such as "Accounts.Account.Logo.Add".
    ''' Keys under World drop the World segment, e.g. "Accounts.List".
    ''' </summary>
    Public Structure Accounts
        ''' <summary>
        ''' Account nests five sub-groups, so every key below it has four segments: the group, the
        ''' scope, the sub-group and the action. NameOf(Account) inside those sub-groups finds
        ''' Accounts.Account by searching outward from the innermost structure, because none of
        ''' Applications, Images, Legend, Logo or MaintenanceMode declares a member named Account.
        ''' Adding an Account member to one of them would make NameOf find that member instead,
        ''' though the text would stay the same as long as the spelling matched.
        ''' </summary>
        Public Structure Account
            ''' <summary>
            ''' NameOf(Applications) in this structure resolves to Accounts.Account.Applications,
            ''' the nearest declaration, and not to the top-level Applications group. Both are
            ''' spelled the same, so the key text does not depend on which one is found. Renaming
            ''' only this nested structure would change the third segment of both keys here and
            ''' leave the top-level Applications keys as they are.
            ''' </summary>
            Public Structure Applications
                ''' <summary>
                ''' NameOf(Add) names this constant itself, and NameOf(Accounts) and
                ''' NameOf(Account) name the enclosing structures. The result is
                ''' "Accounts.Account.Applications.Add". A Const may use NameOf on itself
                ''' because NameOf only reads the identifier and does not evaluate the value.
                ''' </summary>
                Public Const Add As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Applications) + "." + NameOf(Add)
                ''' <summary>
                ''' Delete copies Add's expression with only the last NameOf changed, which gives
                ''' "Accounts.Account.Applications.Delete". When a new action is added by copying
                ''' one of these lines, the final NameOf must name the new constant. Otherwise the
                ''' copy keeps the old last segment, and two constants end up holding the same
                ''' string.
                ''' </summary>
                Public Const Delete As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Applications) + "." + NameOf(Delete)
            End Structure

            ''' <summary>
            ''' Images here has Add, Preprocess and Process and stops at four segments. Unlike
            ''' Tests.User.Images, it has no nested Image or Respondents structure, so no deeper
            ''' keys start with "Accounts.Account.Images".
            ''' </summary>
            Public Structure Images
                ''' <summary>
                ''' Add here is "Accounts.Account.Images.Add". It differs from
                ''' "Accounts.Account.Logo.Add" and "Accounts.Account.Legend.Add" only in the third
                ''' segment, so the sub-group name alone decides which of these keys a caller gets.
                ''' </summary>
                Public Const Add As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Images) + "." + NameOf(Add)
                Public Const Preprocess As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Images) + "." + NameOf(Preprocess)
                ''' <summary>
                ''' Process is "Accounts.Account.Images.Process". The line above gives
                ''' "Accounts.Account.Images.Preprocess", whose last segment contains the text
                ''' "process" but is a separate, longer string. The two keys only match when whole
                ''' strings are compared.
                ''' </summary>
                Public Const Process As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Images) + "." + NameOf(Process)
            End Structure

            ''' <summary>
            ''' Legend and Logo declare the same four actions: Exists, Item, Add and Delete. Their
            ''' keys differ only in the third segment, e.g. "Accounts.Account.Legend.Exists" against
            ''' "Accounts.Account.Logo.Exists". Renaming either structure moves all four of its keys
            ''' at once.
            ''' </summary>
            Public Structure Legend
                Public Const Exists As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Legend) + "." + NameOf(Exists)
                Public Const Item As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Legend) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Legend) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Legend) + "." + NameOf(Delete)
            End Structure

            Public Structure Logo
                ''' <summary>
                ''' NameOf(Logo) resolves to this structure from each constant inside it, so all
                ''' four keys share the prefix "Accounts.Account.Logo.". Exists and Item are
                ''' separate strings: "Accounts.Account.Logo.Exists" and
                ''' "Accounts.Account.Logo.Item".
                ''' </summary>
                Public Const Exists As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Logo) + "." + NameOf(Exists)
                Public Const Item As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Logo) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Logo) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(Logo) + "." + NameOf(Delete)
            End Structure

            ''' <summary>
            ''' MaintenanceMode has a pair of opposite actions in place of Add and Delete:
            ''' "Accounts.Account.MaintenanceMode.Activate" and
            ''' "Accounts.Account.MaintenanceMode.Deactivate". This structure declares no Item or
            ''' Exists key.
            ''' </summary>
            Public Structure MaintenanceMode
                Public Const Activate As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(MaintenanceMode) + "." + NameOf(Activate)
                Public Const Deactivate As String = NameOf(Accounts) + "." + NameOf(Account) + "." + NameOf(MaintenanceMode) + "." + NameOf(Deactivate)
            End Structure
        End Structure

        ''' <summary>
        ''' Client is nested in Accounts, so these keys read "Accounts.Client.Query",
        ''' "Accounts.Client.AddRange" and so on.
        ''' </summary>
        Public Structure Client
            ''' <summary>
            ''' Client has no sub-structures, so its keys are three segments. NameOf(Accounts) finds
            ''' the top-level group because nothing named Accounts sits between Client and it. Query
            ''' and List are separate keys: "Accounts.Client.Query" and "Accounts.Client.List".
            ''' </summary>
            Public Const Query As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(List)
            ''' <summary>
            ''' Item is "Accounts.Client.Item". The Range pairs below build on Add, Delete and
            ''' Update only. Query, List and Item have no Range form in this scope.
            ''' </summary>
            Public Const Item As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(Delete)
            ''' <summary>
            ''' DeleteRange appends "Range" to the action name, which gives
            ''' "Accounts.Client.DeleteRange" next to the single "Accounts.Client.Delete". Because
            ''' the longer form is a separate identifier, NameOf returns it whole and not as the
            ''' shorter key plus a suffix.
            ''' </summary>
            Public Const DeleteRange As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Accounts) + "." + NameOf(Client) + "." + NameOf(UpdateRange)
        End Structure

        ''' <summary>
        ''' The World segment is not part of these keys: Query is "Accounts.Query" and Exists is
        ''' "Accounts.Exists".
        ''' </summary>
        Public Structure World
            ''' <summary>
            ''' "Accounts.Query" and "Accounts.Client.Query" differ only by the missing scope
            ''' segment. The number of segments is therefore what separates the World form of an
            ''' action from its scoped form.
            ''' </summary>
            Public Const Query As String = NameOf(Accounts) + "." + NameOf(Query)
            Public Const List As String = NameOf(Accounts) + "." + NameOf(List)
            ''' <summary>
            ''' Exists is "Accounts.Exists". Exists appears only in World among the Accounts scopes.
            ''' Client has no Exists key, although the Legend and Logo sub-groups under Account have
            ''' their own.
            ''' </summary>
            Public Const Exists As String = NameOf(Accounts) + "." + NameOf(Exists)
        End Structure
    End Structure

    ''' <summary>
    ''' Applications has Account and Client scopes plus World. In all three, NameOf(Applications)
    ''' resolves to this top-level structure. The case is different inside
    ''' Accounts.Account.Applications and Clients.Client.Applications, where the same NameOf finds
    ''' the nested structure of that name.
    ''' </summary>
    Public Structure Applications
        Public Structure Account
            ''' <summary>
            ''' The keys read "Applications.Account.List" and "Applications.Account.Query". The
            ''' group segment comes first here, the reverse of "Accounts.Account.Applications.Add",
            ''' so the two groups never produce the same text.
            ''' </summary>
            Public Const List As String = NameOf(Applications) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Query As String = NameOf(Applications) + "." + NameOf(Account) + "." + NameOf(Query)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client.List is "Applications.Client.List" and Client.Query is
            ''' "Applications.Client.Query". The Accounts structure nested below adds a fourth
            ''' segment for its own keys.
            ''' </summary>
            Public Const List As String = NameOf(Applications) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Query As String = NameOf(Applications) + "." + NameOf(Client) + "." + NameOf(Query)

            ''' <summary>
            ''' Inside this structure NameOf(Accounts) resolves to this nested Accounts, not the
            ''' top-level one. Both have the same simple name, so the key is
            ''' "Applications.Client.Accounts.AddRange" either way.
            ''' </summary>
            Public Structure Accounts
                ''' <summary>
                ''' From here NameOf(Client) searches outward past Accounts to Applications.Client,
                ''' and NameOf(Applications) reaches the top-level group. The first two segments
                ''' therefore match the sibling List and Query keys, and only the added Accounts
                ''' segment and the action differ.
                ''' </summary>
                Public Const AddRange As String = NameOf(Applications) + "." + NameOf(Client) + "." + NameOf(Accounts) + "." + NameOf(AddRange)
                ''' <summary>
                ''' This structure has AddRange and Delete but no single Add and no DeleteRange. The
                ''' pair is "Applications.Client.Accounts.AddRange" and
                ''' "Applications.Client.Accounts.Delete".
                ''' </summary>
                Public Const Delete As String = NameOf(Applications) + "." + NameOf(Client) + "." + NameOf(Accounts) + "." + NameOf(Delete)
            End Structure
        End Structure

        ''' <summary>
        ''' World keys skip the World segment: Add is "Applications.Add".
        ''' </summary>
        Public Structure World
            ''' <summary>
            ''' Each World action is two segments, e.g. "Applications.Query" and
            ''' "Applications.Item". Compare "Applications.Account.Query": only the scope segment
            ''' keeps the World and Account forms apart.
            ''' </summary>
            Public Const Query As String = NameOf(Applications) + "." + NameOf(Query)
            Public Const List As String = NameOf(Applications) + "." + NameOf(List)
            Public Const Item As String = NameOf(Applications) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Applications) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Applications) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Applications) + "." + NameOf(Update)
            ''' <summary>
            ''' Exists is "Applications.Exists". Neither the Account nor the Client scope of
            ''' Applications declares Exists, so this is the only Exists key in the group.
            ''' </summary>
            Public Const Exists As String = NameOf(Applications) + "." + NameOf(Exists)

            ''' <summary>
            ''' Clients sits inside World, so its keys skip World as well:
            ''' "Applications.Clients.AddRange" and "Applications.Clients.Delete".
            ''' </summary>
            Public Structure Clients
                ''' <summary>
                ''' NameOf(Clients) resolves to this nested World.Clients. World adds no segment, so
                ''' "Applications.Clients.AddRange" sits next to the Client scope's
                ''' "Applications.Client.List" and differs from that scope only by the trailing s. A
                ''' sub-structure of World named Client would produce strings in exactly the Client
                ''' scope's form.
                ''' </summary>
                Public Const AddRange As String = NameOf(Applications) + "." + NameOf(Clients) + "." + NameOf(AddRange)
                ''' <summary>
                ''' Delete here is "Applications.Clients.Delete", parallel to
                ''' "Applications.Client.Accounts.Delete" but one segment shorter. These keys share
                ''' no text past "Applications.".
                ''' </summary>
                Public Const Delete As String = NameOf(Applications) + "." + NameOf(Clients) + "." + NameOf(Delete)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Each scope here has only List, apart from User. The keys are
    ''' "Authorizations.Account.List", "Authorizations.Client.List", "Authorizations.User.List"
    ''' and, for World, "Authorizations.List".
    ''' </summary>
    Public Structure Authorizations
        ''' <summary>
        ''' NameOf(Authorizations) resolves to the top-level group and NameOf(Account) to this
        ''' structure, which gives "Authorizations.Account.List". Apart from User, every
        ''' Authorizations scope has this single List key.
        ''' </summary>
        Public Structure Account
            Public Const List As String = NameOf(Authorizations) + "." + NameOf(Account) + "." + NameOf(List)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Authorizations) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure User
            Public Const List As String = NameOf(Authorizations) + "." + NameOf(User) + "." + NameOf(List)
            ''' <summary>
            ''' Item, Add, Delete and Update exist only under User in this group, e.g.
            ''' "Authorizations.User.Item" and "Authorizations.User.Delete". None of them has an
            ''' Account, Client or World counterpart.
            ''' </summary>
            Public Const Item As String = NameOf(Authorizations) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Authorizations) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Authorizations) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Authorizations) + "." + NameOf(User) + "." + NameOf(Update)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Authorizations) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' Account, Client, User and World carry almost the same set of actions. Only the scope
    ''' segment separates them, e.g. "Batches.Account.Delete" and "Batches.User.Delete". The
    ''' World form has no scope segment: "Batches.Delete".
    ''' </summary>
    Public Structure Batches
        ''' <summary>
        ''' Account, Client, User and World here each declare the same ten actions: List, Item,
        ''' LookUp, Exists, Add, AddRange, Delete, DeleteRange, Update and UpdateRange. Each
        ''' constant is computed on its own, so listing them in another order does not change any
        ''' value.
        ''' </summary>
        Public Structure Account
            Public Const List As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(Item)
            ''' <summary>
            ''' NameOf returns the identifier text, so the capital U stays in the key:
            ''' "Batches.Account.LookUp". The same spelling, LookUp, is used in every other group
            ''' that declares this action.
            ''' </summary>
            Public Const LookUp As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(LookUp)
            Public Const Exists As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(Update)
            ''' <summary>
            ''' UpdateRange closes Account's three Range pairs, giving
            ''' "Batches.Account.UpdateRange". Add, Delete and Update each have a Range form here,
            ''' while List, Item, LookUp and Exists do not.
            ''' </summary>
            Public Const UpdateRange As String = NameOf(Batches) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client's keys repeat Account's with "Client" as the middle segment, e.g.
            ''' "Batches.Client.List" and "Batches.Client.LookUp". NameOf(Client) resolves to this
            ''' structure because Batches has no other Client.
            ''' </summary>
            Public Const List As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const LookUp As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(LookUp)

            Public Const Exists As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Batches) + "." + NameOf(Client) + "." + NameOf(UpdateRange)
        End Structure

        ''' <summary>
        ''' User lists Exists and LookUp after UpdateRange, while Account and Client put them near
        ''' the top. The order of members has no effect on the key text, e.g. "Batches.User.Exists".
        ''' </summary>
        Public Structure User
            Public Const List As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(UpdateRange)
            Public Const Exists As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Batches) + "." + NameOf(User) + "." + NameOf(LookUp)
        End Structure

        ''' <summary>
        ''' World keys are two segments: "Batches.LookUp", "Batches.UpdateRange".
        ''' </summary>
        Public Structure World
            ''' <summary>
            ''' World repeats the ten actions with no scope segment. "Batches.List" is the World
            ''' form of "Batches.Account.List", "Batches.Client.List" and "Batches.User.List".
            ''' </summary>
            Public Const List As String = NameOf(Batches) + "." + NameOf(List)
            Public Const Item As String = NameOf(Batches) + "." + NameOf(Item)
            Public Const LookUp As String = NameOf(Batches) + "." + NameOf(LookUp)
            Public Const Exists As String = NameOf(Batches) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Batches) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Batches) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Batches) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Batches) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Batches) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Batches) + "." + NameOf(UpdateRange)

        End Structure
    End Structure

    ''' <summary>
    ''' User has the full set of actions plus Roster. Account lacks single Add, Delete and Item
    ''' keys but has their Range forms, e.g. "Classes.Account.AddRange".
    ''' </summary>
    Public Structure Classes
        Public Structure Account
            ''' <summary>
            ''' Query is "Classes.Account.Query" and List is the separate key
            ''' "Classes.Account.List". Account has no Item key, so a single class is not addressed
            ''' at this scope.
            ''' </summary>
            Public Const Query As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const AddRange As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const DeleteRange As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            ''' <summary>
            ''' Update is the only action here with both a single and a Range key:
            ''' "Classes.Account.Update" and "Classes.Account.UpdateRange". Add and Delete appear
            ''' only as AddRange and DeleteRange.
            ''' </summary>
            Public Const Update As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Classes) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client has a single key, "Classes.Client.List".
            ''' </summary>
            Public Const List As String = NameOf(Classes) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure User
            ''' <summary>
            ''' Within User, NameOf(User) resolves to Classes.User. Item, Add, Delete, Exists and
            ''' LookUp exist only here and not under Account, e.g. "Classes.User.LookUp". Query,
            ''' List and the Range forms appear in both scopes with only the middle segment changed.
            ''' </summary>
            Public Const Query As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Query)
            Public Const List As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(UpdateRange)
            Public Const Exists As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(LookUp)

            ''' <summary>
            ''' Roster sits under Classes.User, giving keys such as
            ''' "Classes.User.Roster.DeleteRange". Terms.Account.Roster produces
            ''' "Terms.Account.Roster.Item", a different string.
            ''' </summary>
            Public Structure Roster
                ''' <summary>
                ''' From inside Roster, NameOf(User) searches outward to Classes.User and
                ''' NameOf(Classes) to the top-level group, so List is "Classes.User.Roster.List".
                ''' Roster has no Update or Exists key, unlike its parent.
                ''' </summary>
                Public Const List As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(List)
                Public Const Item As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Classes) + "." + NameOf(User) + "." + NameOf(Roster) + "." + NameOf(DeleteRange)
            End Structure
        End Structure

        ''' <summary>
        ''' The World key is "Classes.List".
        ''' </summary>
        Public Structure World
            Public Const List As String = NameOf(Classes) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' This group has the same sub-structures as Accounts.Account. Only the first two segments
    ''' differ, so "Clients.Client.Logo.Add" and "Accounts.Account.Logo.Add" are separate keys.
    ''' </summary>
    Public Structure Clients
        ''' <summary>
        ''' Client here does what Account does in Accounts. NameOf(Client) inside its sub-groups
        ''' resolves to this structure, which gives keys such as "Clients.Client.Legend.Exists".
        ''' </summary>
        Public Structure Client
            Public Structure Applications
                ''' <summary>
                ''' NameOf(Applications) resolves to Clients.Client.Applications, the innermost
                ''' match, and NameOf(Clients) to the top-level group. The key is
                ''' "Clients.Client.Applications.Add", four segments, like its Accounts counterpart.
                ''' </summary>
                Public Const Add As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Applications) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Applications) + "." + NameOf(Delete)
            End Structure

            ''' <summary>
            ''' The keys here are "Clients.Client.Images.Add", "Clients.Client.Images.Preprocess"
            ''' and "Clients.Client.Images.Process". Clients.Client declares Applications, Images,
            ''' Legend and Logo, and no MaintenanceMode structure, so
            ''' Accounts.Account.MaintenanceMode has no Clients counterpart.
            ''' </summary>
            Public Structure Images
                Public Const Add As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Images) + "." + NameOf(Add)
                Public Const Preprocess As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Images) + "." + NameOf(Preprocess)
                Public Const Process As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Images) + "." + NameOf(Process)
            End Structure

            Public Structure Legend
                Public Const Exists As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Legend) + "." + NameOf(Exists)
                ''' <summary>
                ''' Legend Item is "Clients.Client.Legend.Item". It differs from
                ''' "Clients.Client.Logo.Item" only in the third segment.
                ''' </summary>
                Public Const Item As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Legend) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Legend) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Legend) + "." + NameOf(Delete)
            End Structure

            Public Structure Logo
                Public Const Exists As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Logo) + "." + NameOf(Exists)
                Public Const Item As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Logo) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Logo) + "." + NameOf(Add)
                ''' <summary>
                ''' Logo Delete is "Clients.Client.Logo.Delete". It matches
                ''' "Accounts.Account.Logo.Delete" except for the first two segments.
                ''' </summary>
                Public Const Delete As String = NameOf(Clients) + "." + NameOf(Client) + "." + NameOf(Logo) + "." + NameOf(Delete)
            End Structure
        End Structure

        ''' <summary>
        ''' World keys skip the World segment: "Clients.Query", "Clients.Exists".
        ''' </summary>
        Public Structure World
            Public Const Query As String = NameOf(Clients) + "." + NameOf(Query)
            ''' <summary>
            ''' World actions give "Clients.List", "Clients.Item", "Clients.Add", "Clients.Delete"
            ''' and "Clients.Update". They share their first segment with keys such as
            ''' "Clients.Client.Logo.Add", so the second segment, an action or the scope name
            ''' Client, is what tells them apart.
            ''' </summary>
            Public Const List As String = NameOf(Clients) + "." + NameOf(List)
            Public Const Item As String = NameOf(Clients) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Clients) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Clients) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Clients) + "." + NameOf(Update)
            Public Const Exists As String = NameOf(Clients) + "." + NameOf(Exists)
        End Structure
    End Structure

    ''' <summary>
    ''' Keys are four segments, e.g. "Comments.User.Test.AddRange".
    ''' </summary>
    Public Structure Comments
        Public Structure User
            Public Structure Test
                ''' <summary>
                ''' NameOf(User) resolves to Comments.User and NameOf(Comments) to the top-level
                ''' group. User declares no constants of its own, so every Comments key passes
                ''' through "Comments.User.Test".
                ''' </summary>
                Public Const List As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(List)
                Public Const Item As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Delete)
                ''' <summary>
                ''' DeleteRange is "Comments.User.Test.DeleteRange". This structure has Update but
                ''' no UpdateRange, and no Exists.
                ''' </summary>
                Public Const DeleteRange As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Comments) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Update)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' There is no scope structure here, so the keys are two segments: "Cultures.Item" and
    ''' "Cultures.List".
    ''' </summary>
    Public Structure Cultures
        ''' <summary>
        ''' Item and List are declared directly in Cultures, so NameOf(Cultures) and the constant
        ''' name are the only two parts. The strings therefore have the same two-segment form that
        ''' World keys in other groups produce.
        ''' </summary>
        Public Const Item As String = NameOf(Cultures) + "." + NameOf(Item)
        Public Const List As String = NameOf(Cultures) + "." + NameOf(List)
    End Structure

    ''' <summary>
    ''' This group has the same member shapes as parts of Responses.User. The first segment
    ''' keeps the two sets apart, e.g. "DeprecatedResponses.User.Image.Data" and
    ''' "Responses.User.Image.Data".
    ''' </summary>
    Public Structure DeprecatedResponses
        Public Structure User
            ''' <summary>
            ''' Item directly under User is "DeprecatedResponses.User.Item". The sub-structures
            ''' below add a third name before the action.
            ''' </summary>
            Public Const Item As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Item)

            ''' <summary>
            ''' Item and ItemRange, and Data and DataRange, are four separate keys, e.g.
            ''' "DeprecatedResponses.User.CommentImage.DataRange".
            ''' </summary>
            Public Structure CommentImage
                Public Const Item As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(Item)
                Public Const ItemRange As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(ItemRange)

                Public Const Data As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(Data)
                Public Const DataRange As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(DataRange)

            End Structure

            Public Structure Image
                ''' <summary>
                ''' Image has no Range forms, unlike CommentImage. Its keys are
                ''' "DeprecatedResponses.User.Image.Item" and "DeprecatedResponses.User.Image.Data".
                ''' </summary>
                Public Const Item As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Image) + "." + NameOf(Item)
                Public Const Data As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Image) + "." + NameOf(Data)
            End Structure

            ''' <summary>
            ''' Student and Students are separate structures. Their List keys differ only by the
            ''' trailing s: "DeprecatedResponses.User.Student.List" and
            ''' "DeprecatedResponses.User.Students.List".
            ''' </summary>
            Public Structure Student
                Public Const List As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Student) + "." + NameOf(List)
                ''' <summary>
                ''' Update exists only for the singular Student:
                ''' "DeprecatedResponses.User.Student.Update". Students carries List alone.
                ''' </summary>
                Public Const Update As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Student) + "." + NameOf(Update)
            End Structure

            Public Structure Students
                Public Const List As String = NameOf(DeprecatedResponses) + "." + NameOf(User) + "." + NameOf(Students) + "." + NameOf(List)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Client has the full action set. World only reads: "EmailCategories.List" and
    ''' "EmailCategories.Item".
    ''' </summary>
    Public Structure EmailCategories
        Public Structure Client
            ''' <summary>
            ''' Client has eight actions. Add, Delete and Update each come with a Range form, while
            ''' List and Item do not, e.g. "EmailCategories.Client.DeleteRange" next to
            ''' "EmailCategories.Client.Delete".
            ''' </summary>
            Public Const List As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Add As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(EmailCategories) + "." + NameOf(Client) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(EmailCategories) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailCategories) + "." + NameOf(Item)
        End Structure
    End Structure

    ''' <summary>
    ''' This has the same layout as EmailCategories, with the first segment "EmailMergeValues",
    ''' e.g. "EmailMergeValues.Client.UpdateRange".
    ''' </summary>
    Public Structure EmailMergeValues
        Public Structure Client
            ''' <summary>
            ''' NameOf(EmailMergeValues) resolves to the top-level group, so List is
            ''' "EmailMergeValues.Client.List". Only the first segment separates it from
            ''' "EmailCategories.Client.List".
            ''' </summary>
            Public Const List As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Add As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(EmailMergeValues) + "." + NameOf(Client) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(EmailMergeValues) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailMergeValues) + "." + NameOf(Item)
        End Structure
    End Structure

    ''' <summary>
    ''' Client adds CopyLocale to the usual actions, giving "EmailTemplates.Client.CopyLocale".
    ''' World keys are "EmailTemplates.List" and "EmailTemplates.Item".
    ''' </summary>
    Public Structure EmailTemplates
        Public Structure Client
            ''' <summary>
            ''' List is "EmailTemplates.Client.List". Apart from CopyLocale, the Client actions here
            ''' are the same eight that EmailCategories.Client declares.
            ''' </summary>
            Public Const List As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Add As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const CopyLocale As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(CopyLocale)
            Public Const Delete As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(EmailTemplates) + "." + NameOf(Client) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(EmailTemplates) + "." + NameOf(List)
            Public Const Item As String = NameOf(EmailTemplates) + "." + NameOf(Item)
        End Structure
    End Structure

    ''' <summary>
    ''' These keys start with the literal "GradeScale", singular, not NameOf(GradeScales). So
    ''' Account.Add is "GradeScale.Account.Add" and World.List is "GradeScale.List", and
    ''' renaming this structure changes none of them.
    ''' </summary>
    Public Structure GradeScales
        Public Structure Account
            ''' <summary>
            ''' Only the first segment is a literal here. NameOf(Account) resolves to
            ''' GradeScales.Account and NameOf(Add) to this constant, so renaming either of those
            ''' still changes the second or third segment of "GradeScale.Account.Add".
            ''' </summary>
            Public Const Add As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const Delete As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const Item As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(Item)
            ''' <summary>
            ''' Account has six actions. Exists is "GradeScale.Account.Exists", and Test has no
            ''' counterpart to it.
            ''' </summary>
            Public Const Exists As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const List As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Update As String = "GradeScale" + "." + NameOf(Account) + "." + NameOf(Update)
        End Structure

        ''' <summary>
        ''' The key is "GradeScale.Client.List".
        ''' </summary>
        Public Structure Client
            Public Const List As String = "GradeScale" + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        ''' <summary>
        ''' The keys are "GradeScale.Test.Add" and so on. Tests.AnswerKeys.GradeScales builds
        ''' its keys with NameOf and the plural, e.g. "Tests.AnswerKeys.GradeScales.Add", so the
        ''' two sets never share a string.
        ''' </summary>
        Public Structure Test
            ''' <summary>
            ''' Test has five keys, Add, Delete, List, Item and Update, with no Exists, e.g.
            ''' "GradeScale.Test.List". NameOf(Test) resolves to GradeScales.Test.
            ''' </summary>
            Public Const Add As String = "GradeScale" + "." + NameOf(Test) + "." + NameOf(Add)
            Public Const Delete As String = "GradeScale" + "." + NameOf(Test) + "." + NameOf(Delete)
            Public Const List As String = "GradeScale" + "." + NameOf(Test) + "." + NameOf(List)
            Public Const Item As String = "GradeScale" + "." + NameOf(Test) + "." + NameOf(Item)
            Public Const Update As String = "GradeScale" + "." + NameOf(Test) + "." + NameOf(Update)
        End Structure

        ''' <summary>
        ''' The keys are "GradeScale.User.Exists" and so on.
        ''' </summary>
        Public Structure User
            ''' <summary>
            ''' User declares the same six actions as Account, so "GradeScale.User.Update" and
            ''' "GradeScale.Account.Update" differ only in the middle segment.
            ''' </summary>
            Public Const Add As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(Add)
            Public Const Delete As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Item As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Exists As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(Exists)
            Public Const List As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(List)
            Public Const Update As String = "GradeScale" + "." + NameOf(User) + "." + NameOf(Update)
        End Structure

        Public Structure World
            Public Const List As String = "GradeScale" + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' Account has the full action set and a Permissions sub-group. Client and World only have
    ''' Query and List.
    ''' </summary>
    Public Structure Groups
        Public Structure Account
            ''' <summary>
            ''' Account declares eleven actions, the most in Groups. Exists and LookUp are separate
            ''' keys, "Groups.Account.Exists" and "Groups.Account.LookUp", and Add, Delete and
            ''' Update each have a Range form.
            ''' </summary>
            Public Const Query As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
            Public Const Exists As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(LookUp)

            ''' <summary>
            ''' The keys are "Groups.Account.Permissions.Add" and
            ''' "Groups.Account.Permissions.Delete". They are separate from the top-level
            ''' Permissions keys such as "Permissions.Add".
            ''' </summary>
            Public Structure Permissions
                ''' <summary>
                ''' NameOf(Permissions) resolves to this nested structure and not the top-level
                ''' Permissions group. The spelling is the same, so the key text does not depend on
                ''' which one is found.
                ''' </summary>
                Public Const Add As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Permissions) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Groups) + "." + NameOf(Account) + "." + NameOf(Permissions) + "." + NameOf(Delete)
            End Structure
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client has two keys, "Groups.Client.Query" and "Groups.Client.List", each the scoped
            ''' form of a World key below.
            ''' </summary>
            Public Const Query As String = NameOf(Groups) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Groups) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        ''' <summary>
        ''' The keys are "Groups.Query" and "Groups.List".
        ''' </summary>
        Public Structure World
            Public Const Query As String = NameOf(Groups) + "." + NameOf(Query)
            Public Const List As String = NameOf(Groups) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' Every key here sits under World, so it has no scope segment: "Health.Root",
    ''' "Health.Alive", "Health.Version", "Health.Utilization".
    ''' </summary>
    Public Structure Health
        Public Structure World
            ''' <summary>
            ''' NameOf(Root) names this constant, so the key is "Health.Root". All four keys at this
            ''' level are two segments.
            ''' </summary>
            Public Const Root As String = NameOf(Health) + "." + NameOf(Root)
            Public Const Alive As String = NameOf(Health) + "." + NameOf(Alive)
            ''' <summary>
            ''' NameOf(Version) finds this constant before any type of that name outside RouteNames,
            ''' because name lookup starts with the members of the enclosing structure. The key is
            ''' "Health.Version".
            ''' </summary>
            Public Const Version As String = NameOf(Health) + "." + NameOf(Version)
            Public Const Utilization As String = NameOf(Health) + "." + NameOf(Utilization)

            ''' <summary>
            ''' The keys are "Health.Channels.Item" and "Health.Channels.List".
            ''' </summary>
            Public Structure Channels
                Public Const Item As String = NameOf(Health) + "." + NameOf(Channels) + "." + NameOf(Item)
                Public Const List As String = NameOf(Health) + "." + NameOf(Channels) + "." + NameOf(List)
            End Structure

            ''' <summary>
            ''' NameOf(Modules) resolves to this nested structure, not the top-level Modules,
            ''' and the text is the same. The key is "Health.Modules.Version", distinct from
            ''' top-level keys such as "Modules.Item".
            ''' </summary>
            Public Structure Modules
                ''' <summary>
                ''' NameOf(Version) inside Modules resolves to Modules.Version, its own constant, so
                ''' the last segment is "Version", as in "Health.Version". The two keys differ only
                ''' by the Modules segment.
                ''' </summary>
                Public Const Version As String = NameOf(Health) + "." + NameOf(Modules) + "." + NameOf(Version)
            End Structure

            ''' <summary>
            ''' The keys are "Health.Queues.Item" and "Health.Queues.List".
            ''' </summary>
            Public Structure Queues
                Public Const Item As String = NameOf(Health) + "." + NameOf(Queues) + "." + NameOf(Item)
                Public Const List As String = NameOf(Health) + "." + NameOf(Queues) + "." + NameOf(List)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' All four scopes carry the same six actions. Account.Query is
    ''' "ImageHistory.Account.Query", and World.Query is "ImageHistory.Query".
    ''' </summary>
    Public Structure ImageHistory
        Public Structure Account
            ''' <summary>
            ''' ImageHistory has no Range forms. Each action is a single key, e.g.
            ''' "ImageHistory.Account.Delete", with no matching "ImageHistory.Account.DeleteRange".
            ''' </summary>
            Public Const Query As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const Add As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const Item As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const List As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Update As String = NameOf(ImageHistory) + "." + NameOf(Account) + "." + NameOf(Update)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client's keys repeat Account's six with the middle segment changed, e.g.
            ''' "ImageHistory.Client.Update".
            ''' </summary>
            Public Const Query As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const Add As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const Item As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const List As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Update As String = NameOf(ImageHistory) + "." + NameOf(Client) + "." + NameOf(Update)
        End Structure

        Public Structure User
            Public Const Query As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(Query)
            Public Const Add As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Item As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const List As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Update As String = NameOf(ImageHistory) + "." + NameOf(User) + "." + NameOf(Update)
        End Structure

        Public Structure World
            Public Const Query As String = NameOf(ImageHistory) + "." + NameOf(Query)
            Public Const Add As String = NameOf(ImageHistory) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(ImageHistory) + "." + NameOf(Delete)
            Public Const Item As String = NameOf(ImageHistory) + "." + NameOf(Item)
            Public Const List As String = NameOf(ImageHistory) + "." + NameOf(List)
            Public Const Update As String = NameOf(ImageHistory) + "." + NameOf(Update)
        End Structure
    End Structure

    ''' <summary>
    ''' Account and World carry the same five actions. Account.Add is "Locations.Account.Add"
    ''' and World.Add is "Locations.Add".
    ''' </summary>
    Public Structure Locations
        Public Structure Account
            ''' <summary>
            ''' Locations declares only an Account scope and World, so there is no
            ''' "Locations.Client" or "Locations.User" key. Account.List is
            ''' "Locations.Account.List".
            ''' </summary>
            Public Const List As String = NameOf(Locations) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Locations) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Locations) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Locations) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Locations) + "." + NameOf(Account) + "." + NameOf(Update)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Locations) + "." + NameOf(List)
            Public Const Item As String = NameOf(Locations) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Locations) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Locations) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Locations) + "." + NameOf(Update)
        End Structure
    End Structure

    ''' <summary>
    ''' Add exists only in the User scope ("Messages.User.Add"). Complete and ItemRange appear
    ''' in every scope, e.g. "Messages.Account.Complete" and "Messages.ItemRange".
    ''' </summary>
    Public Structure Messages
        Public Structure Account
            ''' <summary>
            ''' Messages has no Delete key in any scope, and ItemRange is its only Range form.
            ''' Account declares Query, List, Item, ItemRange, Update and Complete, e.g.
            ''' "Messages.Account.Query".
            ''' </summary>
            Public Const Query As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const ItemRange As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(ItemRange)
            Public Const Update As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const Complete As String = NameOf(Messages) + "." + NameOf(Account) + "." + NameOf(Complete)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client repeats Account's six actions with "Client" as the middle segment, e.g.
            ''' "Messages.Client.Update".
            ''' </summary>
            Public Const Query As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const ItemRange As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(ItemRange)
            Public Const Update As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(Update)
            Public Const Complete As String = NameOf(Messages) + "." + NameOf(Client) + "." + NameOf(Complete)
        End Structure

        Public Structure User
            ''' <summary>
            ''' User has Account's six actions plus Add, seven keys in all, e.g.
            ''' "Messages.User.Query".
            ''' </summary>
            Public Const Query As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(Query)
            Public Const List As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const ItemRange As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(ItemRange)
            Public Const Add As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const Update As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(Update)
            Public Const Complete As String = NameOf(Messages) + "." + NameOf(User) + "." + NameOf(Complete)
        End Structure

        Public Structure World
            ''' <summary>
            ''' World's six keys drop the scope, e.g. "Messages.Query" and "Messages.Update".
            ''' </summary>
            Public Const Query As String = NameOf(Messages) + "." + NameOf(Query)
            Public Const List As String = NameOf(Messages) + "." + NameOf(List)
            Public Const Item As String = NameOf(Messages) + "." + NameOf(Item)
            Public Const ItemRange As String = NameOf(Messages) + "." + NameOf(ItemRange)
            Public Const Update As String = NameOf(Messages) + "." + NameOf(Update)
            Public Const Complete As String = NameOf(Messages) + "." + NameOf(Complete)
        End Structure
    End Structure

    ''' <summary>
    ''' Account only has List ("Modules.Account.List"). World carries the rest, e.g.
    ''' "Modules.Exists".
    ''' </summary>
    Public Structure Modules
        Public Structure Account
            Public Const List As String = NameOf(Modules) + "." + NameOf(Account) + "." + NameOf(List)
        End Structure

        Public Structure World
            ''' <summary>
            ''' World declares six actions: List, Item, Add, Delete, Update and Exists. Each is two
            ''' segments, such as "Modules.Update". Outside Account, these are the only keys that
            ''' start with "Modules.".
            ''' </summary>
            Public Const List As String = NameOf(Modules) + "." + NameOf(List)
            Public Const Item As String = NameOf(Modules) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Modules) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Modules) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Modules) + "." + NameOf(Update)
            Public Const Exists As String = NameOf(Modules) + "." + NameOf(Exists)
        End Structure
    End Structure

    ''' <summary>
    ''' Stock keys are "Notifications.Stock.Add" and "Notifications.Stock.AddRange". World keys
    ''' drop World, e.g. "Notifications.StatusChange" and "Notifications.ProcessHistory".
    ''' </summary>
    Public Structure Notifications
        Public Structure Stock
            Public Const Add As String = NameOf(Notifications) + "." + NameOf(Stock) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Notifications) + "." + NameOf(Stock) + "." + NameOf(AddRange)
        End Structure

        Public Structure World
            ''' <summary>
            ''' World's Add and AddRange are "Notifications.Add" and "Notifications.AddRange", one
            ''' segment shorter than the Stock pair. StatusChange and ProcessHistory have no Stock
            ''' counterpart.
            ''' </summary>
            Public Const Add As String = NameOf(Notifications) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Notifications) + "." + NameOf(AddRange)
            Public Const StatusChange As String = NameOf(Notifications) + "." + NameOf(StatusChange)
            Public Const ProcessHistory As String = NameOf(Notifications) + "." + NameOf(ProcessHistory)
        End Structure
    End Structure

    ''' <summary>
    ''' NameOf keeps the digit in the identifier, so the keys are "OAuth2.Token" and
    ''' "OAuth2.Logoff".
    ''' </summary>
    Public Structure OAuth2
        Public Structure World
            Public Const Token As String = NameOf(OAuth2) + "." + NameOf(Token)
            Public Const Logoff As String = NameOf(OAuth2) + "." + NameOf(Logoff)
        End Structure
    End Structure

    ''' <summary>
    ''' All keys here are two segments, e.g. "Permissions.ClientAccessPolicy" and
    ''' "Permissions.CrossDomain". They do not overlap the nested "Groups.Account.Permissions"
    ''' keys.
    ''' </summary>
    Public Structure Permissions
        Public Structure World
            ''' <summary>
            ''' The member is named CurrentPermissions, but the last segment is the literal
            ''' "Current", so the key is "Permissions.Current". Renaming this constant leaves
            ''' the key unchanged.
            ''' </summary>
            Public Const CurrentPermissions As String = NameOf(Permissions) + "." + "Current"
            ''' <summary>
            ''' Query, List and Item each read "Permissions." plus the constant name, e.g.
            ''' "Permissions.Query". Here NameOf(Permissions) resolves to the top-level group. The
            ''' other structure of that name is nested inside Groups.Account and is not visible from
            ''' this scope.
            ''' </summary>
            Public Const Query As String = NameOf(Permissions) + "." + NameOf(Query)
            Public Const List As String = NameOf(Permissions) + "." + NameOf(List)
            Public Const Item As String = NameOf(Permissions) + "." + NameOf(Item)
            Public Const ClientAccessPolicy As String = NameOf(Permissions) + "." + NameOf(ClientAccessPolicy)
            Public Const CrossDomain As String = NameOf(Permissions) + "." + NameOf(CrossDomain)
            Public Const Add As String = NameOf(Permissions) + "." + NameOf(Add)
            ''' <summary>
            ''' AddRange, DeleteRange and UpdateRange pair with Add, Delete and Update, e.g.
            ''' "Permissions.DeleteRange" next to "Permissions.Delete".
            ''' </summary>
            Public Const AddRange As String = NameOf(Permissions) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Permissions) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Permissions) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Permissions) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Permissions) + "." + NameOf(UpdateRange)

        End Structure
    End Structure

    ''' <summary>
    ''' Client only has Query and List ("Plans.Client.Query"). World carries the rest without a
    ''' World segment, e.g. "Plans.Update".
    ''' </summary>
    Public Structure Plans
        Public Structure Client
            Public Const Query As String = NameOf(Plans) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Plans) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure World
            ''' <summary>
            ''' World's Query and List give "Plans.Query" and "Plans.List", the World forms of
            ''' "Plans.Client.Query" and "Plans.Client.List".
            ''' </summary>
            Public Const Query As String = NameOf(Plans) + "." + NameOf(Query)
            Public Const List As String = NameOf(Plans) + "." + NameOf(List)
            Public Const Item As String = NameOf(Plans) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Plans) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Plans) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Plans) + "." + NameOf(Update)

            ''' <summary>
            ''' Nested in World, so the keys skip World: "Plans.Clients.AddRange" and
            ''' "Plans.Clients.Delete".
            ''' </summary>
            Public Structure Clients
                ''' <summary>
                ''' NameOf(Clients) resolves to Plans.World.Clients, the nearest match, and not to
                ''' the top-level Clients group. The text is identical, so the key is unaffected.
                ''' </summary>
                Public Const AddRange As String = NameOf(Plans) + "." + NameOf(Clients) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Plans) + "." + NameOf(Clients) + "." + NameOf(Delete)
            End Structure

            ''' <summary>
            ''' NameOf(Modules) resolves to this nested structure. The key is
            ''' "Plans.Modules.AddRange", distinct from the top-level "Modules.*" keys.
            ''' </summary>
            Public Structure Modules
                Public Const AddRange As String = NameOf(Plans) + "." + NameOf(Modules) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Plans) + "." + NameOf(Modules) + "." + NameOf(Delete)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' This is the deepest group. Keys run up to five segments, e.g.
    ''' "Preferences.Analysis.File.Account.Item".
    ''' </summary>
    Public Structure Preferences
        Public Structure Analysis
            Public Structure Account
                ''' <summary>
                ''' Inside Analysis, NameOf(Account) resolves to Preferences.Analysis.Account, which
                ''' gives "Preferences.Analysis.Account.Item". Account, Client and User under
                ''' Analysis each carry Item, List and Update.
                ''' </summary>
                Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Account) + "." + NameOf(Item)
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Account) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Account) + "." + NameOf(Update)
            End Structure

            Public Structure Client
                ''' <summary>
                ''' Client's Item is "Preferences.Analysis.Client.Item". It differs from the Account
                ''' form only in the third segment.
                ''' </summary>
                Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Client) + "." + NameOf(Item)
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Client) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Client) + "." + NameOf(Update)
            End Structure

            ''' <summary>
            ''' Inside File, NameOf(Account), NameOf(Client) and NameOf(User) resolve to File's
            ''' own structures. They have the same text as the Analysis-level ones, so the File
            ''' segment is what keeps "Preferences.Analysis.File.Account.Item" apart from
            ''' "Preferences.Analysis.Account.Item".
            ''' </summary>
            Public Structure File
                Public Structure Account
                    ''' <summary>
                    ''' From here NameOf(File) resolves to Preferences.Analysis.File, which gives
                    ''' "Preferences.Analysis.File.Account.Add". The File scopes carry Item, Add and
                    ''' Delete, with no List or Update.
                    ''' </summary>
                    Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Account) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Account) + "." + NameOf(Add)
                    Public Const Delete As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Account) + "." + NameOf(Delete)
                End Structure

                Public Structure Client
                    Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Client) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Client) + "." + NameOf(Add)
                    Public Const Delete As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Client) + "." + NameOf(Delete)
                End Structure

                Public Structure User
                    Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(User) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(User) + "." + NameOf(Add)
                    Public Const Delete As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(User) + "." + NameOf(Delete)
                End Structure

                ''' <summary>
                ''' World drops its own segment but keeps File: "Preferences.Analysis.File.Item"
                ''' and "Preferences.Analysis.File.Add".
                ''' </summary>
                Public Structure World
                    Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(File) + "." + NameOf(Add)
                End Structure
            End Structure

            Public Structure User
                ''' <summary>
                ''' User's List is "Preferences.Analysis.User.List". It is four segments, one fewer
                ''' than "Preferences.Analysis.File.User.Item".
                ''' </summary>
                Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(User) + "." + NameOf(Item)
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(User) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(User) + "." + NameOf(Update)
            End Structure

            ''' <summary>
            ''' The keys are "Preferences.Analysis.Item", "Preferences.Analysis.List" and
            ''' "Preferences.Analysis.Update".
            ''' </summary>
            Public Structure World
                Public Const Item As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Item)
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Analysis) + "." + NameOf(Update)
            End Structure
        End Structure

        ''' <summary>
        ''' The scoped keys follow the usual form, e.g. "Preferences.Reports.Account.List", and
        ''' World gives "Preferences.Reports.List".
        ''' </summary>
        Public Structure Reports
            ''' <summary>
            ''' NameOf here names this constant itself, so the key is "ReportPreferences.List".
            ''' It does not carry the Preferences.Reports prefix that the sibling structures
            ''' carry, and renaming the constant changes the key.
            ''' </summary>
            Public Const ReportPreferences As String = NameOf(ReportPreferences) + "." + "List"

            Public Structure Account
                ''' <summary>
                ''' Inside Preferences.Reports, NameOf(Reports) resolves to this nested structure
                ''' and not the top-level Reports group. The spelling matches, so Account.Update is
                ''' "Preferences.Reports.Account.Update".
                ''' </summary>
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(Account) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(Account) + "." + NameOf(Update)
            End Structure

            Public Structure Client
                ''' <summary>
                ''' Client's keys are "Preferences.Reports.Client.List" and
                ''' "Preferences.Reports.Client.Update". Each Reports scope has this same pair.
                ''' </summary>
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(Client) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(Client) + "." + NameOf(Update)
            End Structure

            Public Structure User
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(User) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(User) + "." + NameOf(Update)
            End Structure

            Public Structure World
                Public Const List As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(List)
                Public Const Update As String = NameOf(Preferences) + "." + NameOf(Reports) + "." + NameOf(Update)
            End Structure
        End Structure

        ''' <summary>
        ''' The keys are three segments, e.g. "Preferences.User.DeleteRange".
        ''' </summary>
        Public Structure User
            ''' <summary>
            ''' NameOf(User) resolves to Preferences.User. This structure declares UpdateRange but
            ''' no single Update, so "Preferences.User.UpdateRange" is the only update key at this
            ''' level.
            ''' </summary>
            Public Const List As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(DeleteRange)
            Public Const UpdateRange As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(UpdateRange)

            ''' <summary>
            ''' The keys are "Preferences.User.Categories.List" and
            ''' "Preferences.User.Categories.Item".
            ''' </summary>
            Public Structure Categories
                Public Const List As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(Categories) + "." + NameOf(List)
                Public Const Item As String = NameOf(Preferences) + "." + NameOf(User) + "." + NameOf(Categories) + "." + NameOf(Item)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Account has its own School, Student and Term sub-groups, e.g.
    ''' "Properties.Account.Term.Update".
    ''' </summary>
    Public Structure Properties
        Public Structure Account
            ''' <summary>
            ''' Properties.Account has seven actions and three sub-groups. The sub-groups repeat the
            ''' same seven actions one segment deeper, e.g. "Properties.Account.List" against
            ''' "Properties.Account.School.List".
            ''' </summary>
            Public Const List As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            ''' <summary>
            ''' No structure in Properties declares UpdateRange. Update is always single, as in
            ''' "Properties.Account.Update", even where Add and Delete have Range forms.
            ''' </summary>
            Public Const Update As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Update)

            Public Structure School
                ''' <summary>
                ''' School, Student and Term have the same seven members, so their keys differ only
                ''' in the third segment. For example, "Properties.Account.School.AddRange" against
                ''' "Properties.Account.Student.AddRange".
                ''' </summary>
                Public Const List As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(School) + "." + NameOf(Update)
            End Structure

            Public Structure Student
                Public Const List As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Student) + "." + NameOf(Update)
            End Structure

            Public Structure Term
                Public Const List As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(AddRange)
                ''' <summary>
                ''' Term's DeleteRange is "Properties.Account.Term.DeleteRange". NameOf(Term)
                ''' resolves to this structure, so renaming it moves all seven Term keys.
                ''' </summary>
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(Account) + "." + NameOf(Term) + "." + NameOf(Update)
            End Structure
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client has no sub-groups, so its keys are three segments, e.g.
            ''' "Properties.Client.Add".
            ''' </summary>
            Public Const List As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Properties) + "." + NameOf(Client) + "." + NameOf(Update)
        End Structure

        Public Structure Plan
            ''' <summary>
            ''' Plan sits at the same level as Client and User, which gives keys such as
            ''' "Properties.Plan.AddRange". NameOf(Plan) resolves to this structure.
            ''' </summary>
            Public Const List As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(List)
            Public Const Item As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Properties) + "." + NameOf(Plan) + "." + NameOf(Update)
        End Structure

        ''' <summary>
        ''' Test exists only as a container here. Its keys start "Properties.Test.Respondent",
        ''' e.g. "Properties.Test.Respondent.AddRange".
        ''' </summary>
        Public Structure Test
            Public Structure Respondent
                ''' <summary>
                ''' From inside Respondent, NameOf(Test) resolves to Properties.Test.
                ''' Properties.User.Test is not in scope here, so the key is
                ''' "Properties.Test.Respondent.List".
                ''' </summary>
                Public Const List As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(Test) + "." + NameOf(Respondent) + "." + NameOf(Update)
            End Structure
        End Structure

        Public Structure User
            ''' <summary>
            ''' NameOf(User) resolves to Properties.User. User's own seven actions are three
            ''' segments, e.g. "Properties.User.DeleteRange", and Class and Test below add a fourth.
            ''' </summary>
            Public Const List As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Update)

            ''' <summary>
            ''' Class is a keyword, so the structure name is escaped. NameOf([Class]) yields
            ''' "Class" without brackets, e.g. "Properties.User.Class.List".
            ''' </summary>
            Public Structure [Class]
                Public Const List As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Update)
            End Structure

            ''' <summary>
            ''' The keys are "Properties.User.Test.List" and so on. They are separate from the
            ''' "Properties.Test.Respondent.*" keys.
            ''' </summary>
            Public Structure Test
                ''' <summary>
                ''' NameOf(Test) here finds Properties.User.Test, the enclosing structure, before
                ''' the group-level Properties.Test. Both give "Test", so the User segment is what
                ''' separates these keys.
                ''' </summary>
                Public Const List As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(User) + "." + NameOf(Test) + "." + NameOf(Update)
            End Structure
        End Structure

        ''' <summary>
        ''' World has a single key of its own, "Properties.List". Application nests below it.
        ''' </summary>
        Public Structure World
            Public Const List As String = NameOf(Properties) + "." + NameOf(List)

            ''' <summary>
            ''' NameOf(Application) resolves to this nested structure, which gives
            ''' "Properties.Application.List" and so on, without World.
            ''' </summary>
            Public Structure Application
                Public Const List As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(List)
                Public Const Item As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(Add)
                Public Const AddRange As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(Delete)
                Public Const DeleteRange As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(DeleteRange)
                Public Const Update As String = NameOf(Properties) + "." + NameOf(Application) + "." + NameOf(Update)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Data has its own Respondent sub-group. Data.List is "Questions.User.Data.List" and
    ''' Data.Respondent.List is "Questions.User.Data.Respondent.List".
    ''' </summary>
    Public Structure Questions
        Public Structure User
            Public Structure Data
                Public Const List As String = NameOf(Questions) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(List)
                ''' <summary>
                ''' Data has UpdateRange with no single Update partner:
                ''' "Questions.User.Data.UpdateRange".
                ''' </summary>
                Public Const UpdateRange As String = NameOf(Questions) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(UpdateRange)

                Public Structure Respondent
                    ''' <summary>
                    ''' NameOf(Data) searches outward to Questions.User.Data, which gives five
                    ''' segments: "Questions.User.Data.Respondent.UpdateRange".
                    ''' </summary>
                    Public Const List As String = NameOf(Questions) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Respondent) + "." + NameOf(List)
                    Public Const UpdateRange As String = NameOf(Questions) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Respondent) + "." + NameOf(UpdateRange)
                End Structure
            End Structure

            Public Structure FieldOffsets
                Public Structure Respondent
                    Public Const List As String = NameOf(Questions) + "." + NameOf(Users) + "." + NameOf(FieldOffsets) + "." + NameOf(Respondent) + "." + NameOf(List)
                End Structure
            End Structure

            Public Structure Pages
                Public Structure Respondent
                    Public Const List As String = NameOf(Questions) + "." + NameOf(Users) + "." + NameOf(Pages) + "." + NameOf(Respondent) + "." + NameOf(List)
                End Structure
            End Structure

            ''' <summary>
            ''' The key is "Questions.User.Template.List".
            ''' </summary>
            Public Structure Template
                Public Const List As String = NameOf(Questions) + "." + NameOf(User) + "." + NameOf(Template) + "." + NameOf(List)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' The keys are "Reports.Account.Query" and, for World, "Reports.Query". Tests.User.Reports
    ''' builds a separate set starting "Tests.User.Reports".
    ''' </summary>
    Public Structure Reports
        Public Structure Account
            ''' <summary>
            ''' Inside Reports.Account, NameOf(Reports) resolves to the top-level group.
            ''' "Reports.Account.Item" and "Reports.Item" differ only by the scope segment.
            ''' </summary>
            Public Const Query As String = NameOf(Reports) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Reports) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Reports) + "." + NameOf(Account) + "." + NameOf(Item)
        End Structure

        Public Structure World
            Public Const Query As String = NameOf(Reports) + "." + NameOf(Query)
            Public Const List As String = NameOf(Reports) + "." + NameOf(List)
            Public Const Item As String = NameOf(Reports) + "." + NameOf(Item)
        End Structure
    End Structure

    ''' <summary>
    ''' Every scope only has List. World adds Types, giving "Resources.Types.List".
    ''' </summary>
    Public Structure Resources
        Public Structure Account
            ''' <summary>
            ''' Each scoped List is three segments, e.g. "Resources.Account.List" and
            ''' "Resources.User.List". None of these scopes declares any other action.
            ''' </summary>
            Public Const List As String = NameOf(Resources) + "." + NameOf(Account) + "." + NameOf(List)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Resources) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure User
            Public Const List As String = NameOf(Resources) + "." + NameOf(User) + "." + NameOf(List)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Resources) + "." + NameOf(List)

            Public Structure Types
                ''' <summary>
                ''' NameOf(Types) resolves to World.Types. World adds no segment, so this key sits
                ''' directly under "Resources.", one segment longer than "Resources.List".
                ''' </summary>
                Public Const List As String = NameOf(Resources) + "." + NameOf(Types) + "." + NameOf(List)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Item, Update and UpdateRange here are "Responses.User.Item" and so on.
    ''' </summary>
    Public Structure Responses
        Public Structure User
            ''' <summary>
            ''' Apart from the first segment, Item matches DeprecatedResponses.User.Item, and
            ''' CommentImage and Image below match that group too. Update and UpdateRange have no
            ''' DeprecatedResponses counterpart.
            ''' </summary>
            Public Const Item As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Update As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(UpdateRange)

            Public Structure CommentImage
                ''' <summary>
                ''' CommentImage has four keys in two pairs: "Responses.User.CommentImage.Item" with
                ''' "...ItemRange", and "...Data" with "...DataRange".
                ''' </summary>
                Public Const Item As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(Item)
                Public Const ItemRange As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(ItemRange)

                Public Const Data As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(Data)
                Public Const DataRange As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(CommentImage) + "." + NameOf(DataRange)
            End Structure

            Public Structure Image
                Public Const Item As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Image) + "." + NameOf(Item)
                Public Const Data As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Image) + "." + NameOf(Data)
            End Structure

            ''' <summary>
            ''' Question and Questions are separate keys: "Responses.User.Question.List" and
            ''' "Responses.User.Questions.List".
            ''' </summary>
            Public Structure Question
                Public Const List As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Question) + "." + NameOf(List)
            End Structure

            ''' <summary>
            ''' NameOf(Questions) resolves to this nested structure, not the top-level
            ''' Questions. The text is the same, so the key is "Responses.User.Questions.List".
            ''' </summary>
            Public Structure Questions
                Public Const List As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Questions) + "." + NameOf(List)
            End Structure

            ''' <summary>
            ''' Respondent and Respondents differ by one letter:
            ''' "Responses.User.Respondent.List" and "Responses.User.Respondents.List".
            ''' </summary>
            Public Structure Respondent
                ''' <summary>
                ''' Only the singular Respondent has an Update key,
                ''' "Responses.User.Respondent.Update". Respondents has List alone.
                ''' </summary>
                Public Const List As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Respondent) + "." + NameOf(List)
                Public Const Update As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Respondent) + "." + NameOf(Update)
            End Structure

            Public Structure Respondents
                Public Const List As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(Respondents) + "." + NameOf(List)
            End Structure

            ''' <summary>
            ''' The key is "Responses.User.WriteIns.List".
            ''' </summary>
            Public Structure WriteIns
                Public Const List As String = NameOf(Responses) + "." + NameOf(User) + "." + NameOf(WriteIns) + "." + NameOf(List)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Account has the full set including ItemRange and LookUp, e.g. "Schools.Account.LookUp".
    ''' Client and World only have List and LookUp.
    ''' </summary>
    Public Structure Schools
        Public Structure Account
            ''' <summary>
            ''' Account's Range forms cover Item, Add, Delete and Update, e.g.
            ''' "Schools.Account.ItemRange". Query and LookUp are separate keys with no Range form.
            ''' </summary>
            Public Const Query As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const ItemRange As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(ItemRange)
            Public Const Item As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
            Public Const LookUp As String = NameOf(Schools) + "." + NameOf(Account) + "." + NameOf(LookUp)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Schools) + "." + NameOf(Client) + "." + NameOf(List)
            ''' <summary>
            ''' Client's two keys are "Schools.Client.List" and "Schools.Client.LookUp". World has
            ''' the same pair as "Schools.List" and "Schools.LookUp".
            ''' </summary>
            Public Const LookUp As String = NameOf(Schools) + "." + NameOf(Client) + "." + NameOf(LookUp)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Schools) + "." + NameOf(List)
            Public Const LookUp As String = NameOf(Schools) + "." + NameOf(LookUp)
        End Structure
    End Structure

    ''' <summary>
    ''' Every scope has List, Item and Delete. Only User adds CurrentSession, giving
    ''' "Sessions.User.CurrentSession".
    ''' </summary>
    Public Structure Sessions
        Public Structure Account
            ''' <summary>
            ''' Account, Client and World each have List, Item and Delete only. No scope in Sessions
            ''' declares Add, e.g. "Sessions.Account.Delete".
            ''' </summary>
            Public Const List As String = NameOf(Sessions) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Sessions) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Delete As String = NameOf(Sessions) + "." + NameOf(Account) + "." + NameOf(Delete)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Sessions) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Sessions) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Delete As String = NameOf(Sessions) + "." + NameOf(Client) + "." + NameOf(Delete)
        End Structure

        Public Structure User
            Public Const List As String = NameOf(Sessions) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Sessions) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Delete As String = NameOf(Sessions) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const CurrentSession As String = NameOf(Sessions) + "." + NameOf(User) + "." + NameOf(CurrentSession)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Sessions) + "." + NameOf(List)
            Public Const Item As String = NameOf(Sessions) + "." + NameOf(Item)
            Public Const Delete As String = NameOf(Sessions) + "." + NameOf(Delete)
        End Structure
    End Structure

    ''' <summary>
    ''' Account carries every action plus Preview, giving "Students.Account.Preview". Client and
    ''' World only have List.
    ''' </summary>
    Public Structure Students
        Public Structure Account
            ''' <summary>
            ''' Account declares fourteen keys, including both Item and ItemRange, e.g.
            ''' "Students.Account.ItemRange". Add, Delete and Update each have a Range form here.
            ''' </summary>
            Public Const Query As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const ItemRange As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(ItemRange)
            Public Const Item As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
            Public Const Exists As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(LookUp)
            Public Const Preview As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Preview)

            ''' <summary>
            ''' Built from NameOf(Preview) plus the literal ".Item", this gives
            ''' "Students.Account.Preview.Item", one segment below the Preview key. Renaming
            ''' PreviewItem leaves the key unchanged, but renaming Preview changes both keys.
            ''' </summary>
            Public Const PreviewItem As String = NameOf(Students) + "." + NameOf(Account) + "." + NameOf(Preview) + ".Item"
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client and World each have only List: "Students.Client.List" and "Students.List".
            ''' </summary>
            Public Const List As String = NameOf(Students) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Students) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' Account adds ActiveSubscription ("Subscriptions.Account.ActiveSubscription") and a
    ''' Modules sub-group.
    ''' </summary>
    Public Structure Subscriptions
        Public Structure Account
            ''' <summary>
            ''' Account's keys include "Subscriptions.Account.Query" and
            ''' "Subscriptions.Account.Item". At this level there are no Range forms. The only one
            ''' is AddRange in the Modules structure below.
            ''' </summary>
            Public Const Query As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const ActiveSubscription As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(ActiveSubscription)
            Public Const Item As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Update)
            ''' <summary>
            ''' NameOf(Modules) resolves to this nested structure. The key is
            ''' "Subscriptions.Account.Modules.AddRange".
            ''' </summary>
            Public Structure Modules
                Public Const AddRange As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Modules) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Subscriptions) + "." + NameOf(Account) + "." + NameOf(Modules) + "." + NameOf(Delete)
            End Structure
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client and World declare only Query and List: "Subscriptions.Client.Query" and
            ''' "Subscriptions.Query".
            ''' </summary>
            Public Const Query As String = NameOf(Subscriptions) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Subscriptions) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure World
            Public Const Query As String = NameOf(Subscriptions) + "." + NameOf(Query)
            Public Const List As String = NameOf(Subscriptions) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' The key is "TemplateInfo.User.Item".
    ''' </summary>
    Public Structure TemplateInfo
        Public Structure User
            Public Const Item As String = NameOf(TemplateInfo) + "." + NameOf(User) + "." + NameOf(Item)
        End Structure
    End Structure

    ''' <summary>
    ''' Everything here sits under World, so the keys start "Templates." directly, e.g.
    ''' "Templates.Exists".
    ''' </summary>
    Public Structure Templates
        Public Structure World
            ''' <summary>
            ''' Item, Add, Delete and Exists give "Templates.Item" and so on. AnswerSheet and
            ''' VirtualForm below add one or two segments after "Templates.".
            ''' </summary>
            Public Const Item As String = NameOf(Templates) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Templates) + "." + NameOf(Add)
            Public Const Delete As String = NameOf(Templates) + "." + NameOf(Delete)
            Public Const Exists As String = NameOf(Templates) + "." + NameOf(Exists)

            ''' <summary>
            ''' The keys include "Templates.AnswerSheet.Data" and, one level down,
            ''' "Templates.AnswerSheet.Page.Data".
            ''' </summary>
            Public Structure AnswerSheet
                Public Const Item As String = NameOf(Templates) + "." + NameOf(AnswerSheet) + "." + NameOf(Item)
                Public Const Data As String = NameOf(Templates) + "." + NameOf(AnswerSheet) + "." + NameOf(Data)

                Public Structure Page
                    ''' <summary>
                    ''' NameOf(AnswerSheet) searches outward from Page to its parent, so the Page
                    ''' keys keep the AnswerSheet segment: "Templates.AnswerSheet.Page.Item".
                    ''' </summary>
                    Public Const Item As String = NameOf(Templates) + "." + NameOf(AnswerSheet) + "." + NameOf(Page) + "." + NameOf(Item)
                    Public Const Data As String = NameOf(Templates) + "." + NameOf(AnswerSheet) + "." + NameOf(Page) + "." + NameOf(Data)
                End Structure
            End Structure

            ''' <summary>
            ''' The key is "Templates.VirtualForm.Item". This is a different string from
            ''' "Tests.User.VirtualForm.Item".
            ''' </summary>
            Public Structure VirtualForm
                Public Const Item As String = NameOf(Templates) + "." + NameOf(VirtualForm) + "." + NameOf(Item)
                ''' <summary>
                ''' Exists is "Templates.VirtualForm.Exists". Tests.User.VirtualForm has no Exists
                ''' key.
                ''' </summary>
                Public Const Exists As String = NameOf(Templates) + "." + NameOf(VirtualForm) + "." + NameOf(Exists)
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Account carries Current, Archive and Unarchive alongside the usual actions, e.g.
    ''' "Terms.Account.Unarchive".
    ''' </summary>
    Public Structure Terms
        Public Structure Account
            ''' <summary>
            ''' Account carries fourteen actions. Current, Archive and Unarchive have no Range
            ''' forms, while Add, Delete and Update do, e.g. "Terms.Account.AddRange".
            ''' </summary>
            Public Const Query As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Current As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Current)
            Public Const Item As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Archive As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Archive)
            Public Const Unarchive As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Unarchive)
            Public Const Delete As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
            Public Const Exists As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(LookUp)

            ''' <summary>
            ''' NameOf(Classes) resolves to this nested structure. The key is
            ''' "Terms.Account.Classes.List", distinct from the top-level "Classes.*" keys.
            ''' </summary>
            Public Structure Classes
                Public Const List As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Classes) + "." + NameOf(List)
            End Structure

            Public Structure Roster
                ''' <summary>
                ''' NameOf(Roster) resolves to Terms.Account.Roster. This Roster has only Item,
                ''' while Classes.User.Roster declares List, Item, Add, AddRange, Delete and
                ''' DeleteRange.
                ''' </summary>
                Public Const Item As String = NameOf(Terms) + "." + NameOf(Account) + "." + NameOf(Roster) + "." + NameOf(Item)
            End Structure
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client and World each carry a single List key: "Terms.Client.List" and "Terms.List".
            ''' </summary>
            Public Const List As String = NameOf(Terms) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        Public Structure World
            Public Const List As String = NameOf(Terms) + "." + NameOf(List)
        End Structure
    End Structure

    ''' <summary>
    ''' This group holds the most nesting. Keys run up to six segments under
    ''' Tests.User.Images.Unrecognized.Data.
    ''' </summary>
    Public Structure Tests
        Public Structure Account
            ''' <summary>
            ''' Account's keys are three segments, such as "Tests.Account.Query". The Respondents
            ''' constant below ends its key with its own name.
            ''' </summary>
            Public Const Query As String = NameOf(Tests) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Tests) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Tests) + "." + NameOf(Account) + "." + NameOf(Item)
            ''' <summary>
            ''' The member is a Const with the same name as the Respondents structures further
            ''' down. NameOf here names the constant, giving "Tests.Account.Respondents".
            ''' </summary>
            Public Const Respondents As String = NameOf(Tests) + "." + NameOf(Account) + "." + NameOf(Respondents)
        End Structure

        ''' <summary>
        ''' AnswerKeys is not under a scope segment. Its own keys are "Tests.AnswerKeys.Blank",
        ''' "Tests.AnswerKeys.Item" and so on, and the scoped lists sit below it.
        ''' </summary>
        Public Structure AnswerKeys
            ''' <summary>
            ''' Blank is "Tests.AnswerKeys.Blank". These five keys sit directly under AnswerKeys,
            ''' while Account, Class, Client and User below each add a scope segment before List.
            ''' </summary>
            Public Const Blank As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Blank)
            Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Add)
            Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Update)
            Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Delete)

            Public Structure Account
                ''' <summary>
                ''' NameOf(Account) resolves to Tests.AnswerKeys.Account and not to Tests.Account.
                ''' Both are spelled alike, so the key is "Tests.AnswerKeys.Account.List".
                ''' </summary>
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Account) + "." + NameOf(List)
            End Structure

            Public Structure [Class]
                ''' <summary>
                ''' NameOf([Class]) gives "Class" without the brackets, so the key is
                ''' "Tests.AnswerKeys.Class.List".
                ''' </summary>
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf([Class]) + "." + NameOf(List)
            End Structure

            Public Structure Client
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Client) + "." + NameOf(List)
            End Structure

            Public Structure GradeScales
                ''' <summary>
                ''' NameOf(GradeScales) finds Tests.AnswerKeys.GradeScales, the nearest structure of
                ''' that name, which gives "Tests.AnswerKeys.GradeScales.Item".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(GradeScales) + "." + NameOf(Item)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(GradeScales) + "." + NameOf(Update)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(GradeScales) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(GradeScales) + "." + NameOf(Delete)
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(GradeScales) + "." + NameOf(List)

            End Structure

            Public Structure Objectives
                ''' <summary>
                ''' Objectives, Questions and Versions declare the same five actions: Item, Update,
                ''' Add, Delete and List. Only the third segment differs, e.g.
                ''' "Tests.AnswerKeys.Objectives.List".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Objectives) + "." + NameOf(Item)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Objectives) + "." + NameOf(Update)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Objectives) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Objectives) + "." + NameOf(Delete)
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Objectives) + "." + NameOf(List)
            End Structure

            Public Structure Questions
                ''' <summary>
                ''' NameOf(Questions) resolves to Tests.AnswerKeys.Questions and not the top-level
                ''' Questions group. The text is the same, which gives
                ''' "Tests.AnswerKeys.Questions.Item".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Item)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Update)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Delete)
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(List)

                ''' <summary>
                ''' The keys are five segments, e.g.
                ''' "Tests.AnswerKeys.Questions.Answers.Update".
                ''' </summary>
                Public Structure Answers
                    ''' <summary>
                    ''' From inside Answers, NameOf(Questions) searches outward to its parent,
                    ''' Tests.AnswerKeys.Questions, and NameOf(AnswerKeys) to the structure above
                    ''' that.
                    ''' </summary>
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Answers) + "." + NameOf(Item)
                    Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Answers) + "." + NameOf(Update)
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Answers) + "." + NameOf(Add)
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Answers) + "." + NameOf(Delete)
                    Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(Answers) + "." + NameOf(List)
                End Structure

                ''' <summary>
                ''' The keys are "Tests.AnswerKeys.Questions.CorrectAnswers.Item" and so on.
                ''' This is separate from the Answers keys above.
                ''' </summary>
                Public Structure CorrectAnswers
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(CorrectAnswers) + "." + NameOf(Item)
                    Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(CorrectAnswers) + "." + NameOf(Update)
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(CorrectAnswers) + "." + NameOf(Add)
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(CorrectAnswers) + "." + NameOf(Delete)
                    Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Questions) + "." + NameOf(CorrectAnswers) + "." + NameOf(List)
                End Structure
            End Structure

            Public Structure User
                ''' <summary>
                ''' NameOf(User) resolves to Tests.AnswerKeys.User, which gives
                ''' "Tests.AnswerKeys.User.List", distinct from "Tests.User.List".
                ''' </summary>
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(User) + "." + NameOf(List)
            End Structure

            Public Structure Versions
                ''' <summary>
                ''' Versions' keys include "Tests.AnswerKeys.Versions.Update". The Questions
                ''' structure below repeats Item and List one level down.
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Item)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Update)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Delete)
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(List)

                ''' <summary>
                ''' NameOf(Questions) resolves to this nested Versions.Questions. The keys are
                ''' "Tests.AnswerKeys.Versions.Questions.Item", distinct from
                ''' "Tests.AnswerKeys.Questions.Item".
                ''' </summary>
                Public Structure Questions
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Questions) + "." + NameOf(Item)
                    Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(Versions) + "." + NameOf(Questions) + "." + NameOf(List)
                End Structure
            End Structure

            Public Structure World
                ''' <summary>
                ''' This World key includes the World segment, "Tests.AnswerKeys.World.List",
                ''' because NameOf(World) is part of the expression. Most World groups build
                ''' their keys without it.
                ''' </summary>
                Public Const List As String = NameOf(Tests) + "." + NameOf(AnswerKeys) + "." + NameOf(World) + "." + NameOf(List)
            End Structure
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client's single key is "Tests.Client.List".
            ''' </summary>
            Public Const List As String = NameOf(Tests) + "." + NameOf(Client) + "." + NameOf(List)
        End Structure

        ''' <summary>
        ''' Within User, NameOf(Respondents) names the constant on its own line and not a nested
        ''' structure, so the key is "Tests.User.Respondents".
        ''' </summary>
        Public Structure User
            ''' <summary>
            ''' Copy and Export are "Tests.User.Copy" and "Tests.User.Export". Each NameOf names the
            ''' constant on its own line.
            ''' </summary>
            Public Const Copy As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Copy)
            Public Const Export As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Export)
            Public Const Query As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Query)
            Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Respondents As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Respondents)
            Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Add)
            ''' <summary>
            ''' AddAdvanced and Add are separate keys, "Tests.User.AddAdvanced" and
            ''' "Tests.User.Add". Neither is a prefix form of the other when whole strings are
            ''' compared.
            ''' </summary>
            Public Const AddAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AddAdvanced)
            Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Update)
            ''' <summary>
            ''' Archive is "Tests.User.Archive". No Tests structure declares Unarchive, unlike
            ''' Terms.Account.
            ''' </summary>
            Public Const Archive As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Archive)

            ''' <summary>
            ''' The keys are "Tests.User.AnalysisData.Item" and "Tests.User.AnalysisData.Email".
            ''' </summary>
            Public Structure AnalysisData
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnalysisData) + "." + NameOf(Item)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnalysisData) + "." + NameOf(Email)
            End Structure

            Public Structure AnalysisFile
                ''' <summary>
                ''' AnalysisFile mirrors AnalysisData with its own third segment:
                ''' "Tests.User.AnalysisFile.Item" and "Tests.User.AnalysisFile.Email".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnalysisFile) + "." + NameOf(Item)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnalysisFile) + "." + NameOf(Email)
            End Structure

            ''' <summary>
            ''' Students nests one level down, giving "Tests.User.AnswerSheets.Students.List".
            ''' </summary>
            Public Structure AnswerSheets
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(Delete)
                ''' <summary>
                ''' Get is a keyword, so the identifier is escaped. NameOf drops the brackets,
                ''' which gives the key "Tests.User.AnswerSheets.Get".
                ''' </summary>
                Public Const [Get] As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf([Get])
                Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(List)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(Email)

                Public Structure Students
                    Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(AnswerSheets) + "." + NameOf(Students) + "." + NameOf(List)
                End Structure
            End Structure

            ''' <summary>
            ''' The escaped name gives "Tests.User.Class.Query" and so on.
            ''' </summary>
            Public Structure [Class]
                Public Const Query As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Query)
                Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(List)
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Item)
                ''' <summary>
                ''' [Class] has no member named Respondents, so NameOf(Respondents) searches outward
                ''' to the Tests.User.Respondents constant, whose name is "Respondents". The key is
                ''' "Tests.User.Class.Respondents".
                ''' </summary>
                Public Const Respondents As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf([Class]) + "." + NameOf(Respondents)
            End Structure

            ''' <summary>
            ''' The keys include "Tests.User.Data.Email" and, nested,
            ''' "Tests.User.Data.Respondents.DeleteRange".
            ''' </summary>
            Public Structure Data
                ''' <summary>
                ''' Data has Item, Add, Delete, Update and Email as four-segment keys, e.g.
                ''' "Tests.User.Data.Update".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Delete)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Update)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Email)

                Public Structure Respondents
                    ''' <summary>
                    ''' NameOf(Respondents) resolves to Tests.User.Data.Respondents, the enclosing
                    ''' structure, and NameOf(Data) to its parent, which gives
                    ''' "Tests.User.Data.Respondents.Item".
                    ''' </summary>
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Respondents) + "." + NameOf(Item)
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Respondents) + "." + NameOf(Delete)
                    Public Const DeleteRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Data) + "." + NameOf(Respondents) + "." + NameOf(DeleteRange)
                End Structure
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.DeprecatedGrades.Students.Item" and "...Add". They are
            ''' separate from the Grades keys below.
            ''' </summary>
            Public Structure DeprecatedGrades
                Public Structure Students
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(DeprecatedGrades) + "." + NameOf(Students) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(DeprecatedGrades) + "." + NameOf(Students) + "." + NameOf(Add)
                End Structure
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.DeprecatedImages.Add" and
            ''' "Tests.User.DeprecatedImages.Exists". They are distinct from the Images group.
            ''' </summary>
            Public Structure DeprecatedImages
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(DeprecatedImages) + "." + NameOf(Add)
                Public Const Exists As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(DeprecatedImages) + "." + NameOf(Exists)
            End Structure

            Public Structure Document
                ''' <summary>
                ''' Document's Item, Add, Delete and Update keys run from "Tests.User.Document.Item"
                ''' to "Tests.User.Document.Update".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Document) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Document) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Document) + "." + NameOf(Delete)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Document) + "." + NameOf(Update)
                Public Const ItemInfo As String = NameOf(Tests) + "." + NameOf(Users) + "." + NameOf(Document) + "." + NameOf(ItemInfo)
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.Downloads.Image.Add" and
            ''' "Tests.User.Downloads.Image.AddRange".
            ''' </summary>
            Public Structure Downloads
                Public Structure Image
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Downloads) + "." + NameOf(Image) + "." + NameOf(Add)
                    Public Const AddRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Downloads) + "." + NameOf(Image) + "." + NameOf(AddRange)
                End Structure
            End Structure

            ''' <summary>
            ''' Item, ItemAdvanced and Email are separate keys, e.g.
            ''' "Tests.User.ExceptionReport.ItemAdvanced".
            ''' </summary>
            Public Structure ExceptionReport
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionReport) + "." + NameOf(Item)
                Public Const ItemAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionReport) + "." + NameOf(ItemAdvanced)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionReport) + "." + NameOf(Email)
            End Structure

            ''' <summary>
            ''' Count is "Tests.User.ExceptionSummary.Count".
            ''' </summary>
            Public Structure ExceptionSummary
                ''' <summary>
                ''' ExceptionSummary shares Item and ItemAdvanced with ExceptionReport and
                ''' Exceptions. The third segment keeps "Tests.User.ExceptionSummary.Item" apart
                ''' from "Tests.User.Exceptions.Item".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionSummary) + "." + NameOf(Item)
                Public Const ItemAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionSummary) + "." + NameOf(ItemAdvanced)
                ''' <summary>
                ''' NameOf(Count) names this constant, found in the enclosing structure before any
                ''' Count member elsewhere, so the key ends in "Count".
                ''' </summary>
                Public Const Count As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(ExceptionSummary) + "." + NameOf(Count)
            End Structure

            Public Structure Exceptions
                ''' <summary>
                ''' Exceptions has only Item and ItemAdvanced. Unlike ExceptionReport it has no
                ''' Email key.
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Exceptions) + "." + NameOf(Item)
                Public Const ItemAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Exceptions) + "." + NameOf(ItemAdvanced)
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.GradeBook.Item" and "Tests.User.GradeBook.Email".
            ''' </summary>
            Public Structure GradeBook
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(GradeBook) + "." + NameOf(Item)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(GradeBook) + "." + NameOf(Email)
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.Grades.Class.Add" and
            ''' "Tests.User.Grades.Respondents.Add".
            ''' </summary>
            Public Structure Grades
                Public Structure [Class]
                    ''' <summary>
                    ''' NameOf([Class]) here resolves to Grades.[Class], the enclosing structure,
                    ''' and not to Tests.User.[Class]. Both give "Class", so the key is
                    ''' "Tests.User.Grades.Class.Item".
                    ''' </summary>
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Grades) + "." + NameOf([Class]) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Grades) + "." + NameOf([Class]) + "." + NameOf(Add)
                End Structure

                Public Structure Respondents
                    ''' <summary>
                    ''' NameOf(Respondents) resolves to Grades.Respondents itself, which gives
                    ''' "Tests.User.Grades.Respondents.Item".
                    ''' </summary>
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Grades) + "." + NameOf(Respondents) + "." + NameOf(Item)
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Grades) + "." + NameOf(Respondents) + "." + NameOf(Add)
                End Structure
            End Structure

            ''' <summary>
            ''' The four Process variants are separate keys, e.g.
            ''' "Tests.User.Images.ProcessBatchAdvanced".
            ''' </summary>
            Public Structure Images
                ''' <summary>
                ''' AddRange is "Tests.User.Images.AddRange". There is no single Add at this level,
                ''' while the Image structure below has "Tests.User.Images.Image.Add".
                ''' </summary>
                Public Const AddRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(AddRange)
                ''' <summary>
                ''' The key carries the identifier as spelled, "Tests.User.Images.Exist", while
                ''' the nested Image structure below ends its key in "Exists". The two strings
                ''' are not interchangeable.
                ''' </summary>
                Public Const Exist As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Exist)
                Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(List)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Delete)
                ''' <summary>
                ''' The key keeps the identifier's casing, "Tests.User.Images.PreProcess", while
                ''' Accounts.Account.Images and Clients.Client.Images produce "Preprocess" with
                ''' a lower-case p.
                ''' </summary>
                Public Const PreProcess As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(PreProcess)
                Public Const Process As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Process)
                ''' <summary>
                ''' ProcessAdvanced, ProcessBatch and ProcessBatchAdvanced each end in their full
                ''' identifier. Their keys match "Tests.User.Images.Process" only up to that last
                ''' segment.
                ''' </summary>
                Public Const ProcessAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(ProcessAdvanced)
                Public Const ProcessBatch As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(ProcessBatch)
                Public Const ProcessBatchAdvanced As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(ProcessBatchAdvanced)

                ''' <summary>
                ''' The keys are "Tests.User.Images.DeprecatedPages.Item", "...Data" and
                ''' "...Delete".
                ''' </summary>
                Public Structure DeprecatedPages
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(DeprecatedPages) + "." + NameOf(Item)
                    Public Const Data As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(DeprecatedPages) + "." + NameOf(Data)
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(DeprecatedPages) + "." + NameOf(Delete)
                End Structure

                ''' <summary>
                ''' The structure name Image is singular inside the plural Images, giving
                ''' "Tests.User.Images.Image.ItemRange".
                ''' </summary>
                Public Structure Image
                    ''' <summary>
                    ''' From inside Image, NameOf(Images) searches outward to the parent
                    ''' Tests.User.Images. Image declares both Item and ItemRange, e.g.
                    ''' "Tests.User.Images.Image.ItemRange".
                    ''' </summary>
                    Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(Add)
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(Item)
                    Public Const ItemRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(ItemRange)
                    Public Const Data As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(Data)
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(Delete)
                    Public Const Exists As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Image) + "." + NameOf(Exists)
                End Structure

                Public Structure Respondents
                    Public Structure Images
                        ''' <summary>
                        ''' The segment after Images is the literal "Respondent", singular,
                        ''' although the enclosing structure is Respondents, so this key is
                        ''' "Tests.User.Images.Respondent.Images.Delete". NameOf(Images) on this
                        ''' line resolves to the innermost Images structure. It has the same
                        ''' simple name as its grandparent, so the text is the same either way.
                        ''' </summary>
                        Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + "Respondent" + "." + NameOf(Images) + "." + NameOf(Delete)
                        ''' <summary>
                        ''' List follows Delete's layout, with the literal singular segment:
                        ''' "Tests.User.Images.Respondent.Images.List".
                        ''' </summary>
                        Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + "Respondent" + "." + NameOf(Images) + "." + NameOf(List)
                        ''' <summary>
                        ''' Exist keeps the spelling of its identifier, which gives
                        ''' "Tests.User.Images.Respondent.Images.Exist", the same last segment as
                        ''' the Images.Exist constant.
                        ''' </summary>
                        Public Const Exist As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + "Respondent" + "." + NameOf(Images) + "." + NameOf(Exist)
                        Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + "Respondent" + "." + NameOf(Images) + "." + NameOf(Item)
                    End Structure
                End Structure

                ''' <summary>
                ''' Item and Update are "Tests.User.Images.Unrecognized.Item" and so on. Data
                ''' nests one level deeper.
                ''' </summary>
                Public Structure Unrecognized
                    ''' <summary>
                    ''' Unrecognized has no Images member, so NameOf(Images) searches outward to
                    ''' Tests.User.Images. The keys begin "Tests.User.Images.Unrecognized".
                    ''' </summary>
                    Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Item)
                    Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Update)

                    ''' <summary>
                    ''' These are the longest keys, e.g.
                    ''' "Tests.User.Images.Unrecognized.Data.DeleteRange".
                    ''' </summary>
                    Public Structure Data
                        Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(Item)
                        Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(List)
                        Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(Update)
                        ''' <summary>
                        ''' UpdateRange is "Tests.User.Images.Unrecognized.Data.UpdateRange", six
                        ''' segments, the same depth as the other Data keys.
                        ''' </summary>
                        Public Const UpdateRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(UpdateRange)
                        Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(Delete)
                        Public Const DeleteRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Unrecognized) + "." + NameOf(Data) + "." + NameOf(DeleteRange)
                    End Structure
                End Structure
            End Structure

            Public Structure Import
                Public Const ScantronScore As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Import) + "." + NameOf(ScantronScore)
                ''' <summary>
                ''' NameOf(Test) names this constant, giving "Tests.User.Import.Test".
                ''' </summary>
                Public Const Test As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Import) + "." + NameOf(Test)
            End Structure

            ''' <summary>
            ''' ItemBlank is "Tests.User.Key.ItemBlank". Version.Delete is
            ''' "Tests.User.Key.Version.Delete", a separate string from
            ''' "Tests.AnswerKeys.Versions.Delete".
            ''' </summary>
            Public Structure Key
                ''' <summary>
                ''' Key has no List. Its keys are "Tests.User.Key.Item", "...ItemBlank", "...Add",
                ''' "...Delete" and "...Update".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(Item)
                Public Const ItemBlank As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(ItemBlank)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(Add)
                Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(Delete)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(Update)

                Public Structure Version
                    ''' <summary>
                    ''' NameOf(Version) resolves to Tests.User.Key.Version, the enclosing structure,
                    ''' ahead of any type of that name outside RouteNames.
                    ''' </summary>
                    Public Const Delete As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Key) + "." + NameOf(Version) + "." + NameOf(Delete)
                End Structure
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.Package.Item" and "Tests.User.Package.Add".
            ''' </summary>
            Public Structure Package
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Package) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Package) + "." + NameOf(Add)
            End Structure

            ''' <summary>
            ''' Batch, EmailRange and the others are "Tests.User.Reports.Batch" and so on.
            ''' Students.Email is "Tests.User.Reports.Students.Email".
            ''' </summary>
            Public Structure Reports
                Public Const Batch As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(Batch)
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(Item)
                Public Const ItemRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(ItemRange)
                Public Const List As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(List)
                Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(Email)
                ''' <summary>
                ''' Email and EmailRange form a single and Range pair, "Tests.User.Reports.Email"
                ''' and "Tests.User.Reports.EmailRange", as Item and ItemRange do.
                ''' </summary>
                Public Const EmailRange As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(EmailRange)

                Public Structure Students
                    Public Const Email As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Reports) + "." + NameOf(Students) + "." + NameOf(Email)
                End Structure
            End Structure

            ''' <summary>
            ''' The keys are "Tests.User.Template.Add" and so on. They are distinct from
            ''' "Templates.Add".
            ''' </summary>
            Public Structure Template
                ''' <summary>
                ''' NameOf(Template) resolves to Tests.User.Template, which gives
                ''' "Tests.User.Template.Item".
                ''' </summary>
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Template) + "." + NameOf(Item)
                Public Const Add As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(Template) + "." + NameOf(Add)
            End Structure

            ''' <summary>
            ''' Replace and Update are separate keys: "Tests.User.VirtualForm.Replace" and
            ''' "Tests.User.VirtualForm.Update".
            ''' </summary>
            Public Structure VirtualForm
                Public Const Item As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(VirtualForm) + "." + NameOf(Item)
                Public Const Update As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(VirtualForm) + "." + NameOf(Update)
                Public Const Replace As String = NameOf(Tests) + "." + NameOf(User) + "." + NameOf(VirtualForm) + "." + NameOf(Replace)
            End Structure
        End Structure

        ''' <summary>
        ''' World keys drop World: "Tests.List" and "Tests.ProcessEmail".
        ''' </summary>
        Public Structure World
            Public Const List As String = NameOf(Tests) + "." + NameOf(List)
            ''' <summary>
            ''' ProcessEmail is "Tests.ProcessEmail", two segments with no scope.
            ''' </summary>
            Public Const ProcessEmail As String = NameOf(Tests) + "." + NameOf(ProcessEmail)
        End Structure
    End Structure

    ''' <summary>
    ''' Account, Client and User carry the same six actions. Only the scope segment differs,
    ''' e.g. "Themes.Client.AddFile".
    ''' </summary>
    Public Structure Themes
        Public Structure Account
            ''' <summary>
            ''' Exists appears in each Themes scope, e.g. "Themes.Account.Exists". Themes declares
            ''' no World structure, so there is no two-segment "Themes.List".
            ''' </summary>
            Public Const List As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Exists As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(Add)
            ''' <summary>
            ''' AddFile is separate from Add: "Themes.Account.AddFile" and "Themes.Account.Add".
            ''' </summary>
            Public Const AddFile As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Themes) + "." + NameOf(Account) + "." + NameOf(Delete)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Exists As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Themes) + "." + NameOf(Client) + "." + NameOf(Delete)
        End Structure

        Public Structure User
            Public Const List As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Exists As String = NameOf(Themes) + "." + NameOf(User) + "." + NameOf(Exists)
        End Structure
    End Structure

    ''' <summary>
    ''' There is no scope structure, so the keys are "TimeZones.Item" and "TimeZones.List".
    ''' </summary>
    Public Structure TimeZones
        Public Const Item As String = NameOf(TimeZones) + "." + NameOf(Item)
        Public Const List As String = NameOf(TimeZones) + "." + NameOf(List)
    End Structure

    ''' <summary>
    ''' The scoped keys follow the usual form, e.g. "Translations.Account.AddFile".
    ''' </summary>
    Public Structure Translations
        Public Structure Account
            ''' <summary>
            ''' The Account, Client and User keys here follow the Themes layout with the first
            ''' segment changed, e.g. "Translations.Client.Exists".
            ''' </summary>
            Public Const List As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Exists As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Translations) + "." + NameOf(Account) + "." + NameOf(Delete)
        End Structure

        Public Structure Client
            Public Const List As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const Item As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(Item)
            Public Const Exists As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Translations) + "." + NameOf(Client) + "." + NameOf(Delete)
        End Structure

        Public Structure User
            Public Const List As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(List)
            Public Const Item As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(Delete)
            Public Const Exists As String = NameOf(Translations) + "." + NameOf(User) + "." + NameOf(Exists)
        End Structure

        ''' <summary>
        ''' Every key in this group includes NameOf(World), e.g. "Translations.World.List" and
        ''' "Translations.World.AddFile". Keys in most other World groups leave World out.
        ''' </summary>
        Public Structure World
            Public Const List As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(List)
            Public Const Item As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(Item)
            Public Const Exists As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(Exists)
            Public Const Add As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(Add)
            Public Const AddFile As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(AddFile)
            Public Const Delete As String = NameOf(Translations) + "." + NameOf(World) + "." + NameOf(Delete)
        End Structure
    End Structure

    ''' <summary>
    ''' Account has the full action set. Client adds GetTOS, giving "Users.Client.GetTOS".
    ''' </summary>
    Public Structure Users
        Public Structure Account
            ''' <summary>
            ''' Account has nine actions. Add, Delete and Update each have a Range form, e.g.
            ''' "Users.Account.UpdateRange".
            ''' </summary>
            Public Const Query As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(Query)
            Public Const List As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(List)
            Public Const Item As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(Item)
            Public Const Add As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(Add)
            Public Const AddRange As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(AddRange)
            Public Const Delete As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(Delete)
            Public Const DeleteRange As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(DeleteRange)
            Public Const Update As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(Update)
            Public Const UpdateRange As String = NameOf(Users) + "." + NameOf(Account) + "." + NameOf(UpdateRange)
        End Structure

        Public Structure Client
            ''' <summary>
            ''' Client's Query and List are "Users.Client.Query" and "Users.Client.List".
            ''' </summary>
            Public Const Query As String = NameOf(Users) + "." + NameOf(Client) + "." + NameOf(Query)
            Public Const List As String = NameOf(Users) + "." + NameOf(Client) + "." + NameOf(List)
            Public Const GetTOS As String = NameOf(Users) + "." + NameOf(Client) + "." + NameOf(GetTOS)
        End Structure

        ''' <summary>
        ''' The keys are "Users.User.VerifyPassword" and "Users.User.AcceptTOS".
        ''' </summary>
        Public Structure User
            Public Const VerifyPassword As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(VerifyPassword)
            Public Const AcceptTOS As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(AcceptTOS)

            ''' <summary>
            ''' NameOf(Groups) resolves to this nested structure. The keys are
            ''' "Users.User.Groups.AddRange" and "Users.User.Groups.Delete", distinct from the
            ''' top-level "Groups.*" keys.
            ''' </summary>
            Public Structure Groups
                Public Const AddRange As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Groups) + "." + NameOf(AddRange)
                Public Const Delete As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Groups) + "." + NameOf(Delete)
            End Structure

            Public Structure Images
                ''' <summary>
                ''' NameOf(Images) resolves to Users.User.Images, which gives
                ''' "Users.User.Images.Add". There are no Item, Delete or Exists keys here.
                ''' </summary>
                Public Const Add As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Add)
                ''' <summary>
                ''' The key keeps the identifier's casing: "Users.User.Images.PreProcess".
                ''' </summary>
                Public Const PreProcess As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(PreProcess)
                Public Const Process As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(Process)
                ''' <summary>
                ''' ProcessAdvanced is "Users.User.Images.ProcessAdvanced". Unlike
                ''' Tests.User.Images, there is no ProcessBatch at this level.
                ''' </summary>
                Public Const ProcessAdvanced As String = NameOf(Users) + "." + NameOf(User) + "." + NameOf(Images) + "." + NameOf(ProcessAdvanced)
            End Structure
        End Structure

        ''' <summary>
        ''' World keys drop World: "Users.Query", "Users.Exists", "Users.LookUp".
        ''' </summary>
        Public Structure World
            Public Const Query As String = NameOf(Users) + "." + NameOf(Query)
            Public Const List As String = NameOf(Users) + "." + NameOf(List)
            Public Const Exists As String = NameOf(Users) + "." + NameOf(Exists)
            Public Const LookUp As String = NameOf(Users) + "." + NameOf(LookUp)
        End Structure
    End Structure

    ''' <summary>
    ''' All keys sit under World and drop that segment, e.g. "VA.Create", "VA.Convert",
    ''' "VA.Data".
    ''' </summary>
    Public Structure VA
        Public Structure World
            Public Const Create As String = NameOf(VA) + "." + NameOf(Create)
            Public Const Item As String = NameOf(VA) + "." + NameOf(Item)
            Public Const List As String = NameOf(VA) + "." + NameOf(List)
            ''' <summary>
            ''' NameOf(Convert) names this constant, found in World before any type named Convert
            ''' outside RouteNames, so the key ends in "Convert".
            ''' </summary>
            Public Const Convert As String = NameOf(VA) + "." + NameOf(Convert)
            Public Const Process As String = NameOf(VA) + "." + NameOf(Process)
            Public Const Data As String = NameOf(VA) + "." + NameOf(Data)
        End Structure
    End Structure
End Class
