// Uses QuararexAzure's managers as a client does: saves, lists and deletes a contact and a work,
// asks for the backend's time, and uploads and downloads a file through blob storage.
// Arguments: user key, contact surname, work title, file to upload.
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Quararex.Azure;

static class Program
{
    static async Task<int> Main(string[] args)
    {
        // Exactly four arguments are needed; any other count prints the usage and ends with exit
        // code 1, the same code an error gives.
        if (args.Length != 4)
        {
            Console.WriteLine("Usage: QuararexAzureExample <user key> <contact surname> <work title> <file to upload>");
            return 1;
        }
        try
        {
            var contacts = ContactManager.DefaultManager;
            var works = WorkManager.DefaultManager;
            // Both managers get the same user key and backend id; ManagerTests shows that the key
            // scopes what a manager lists, so the lists printed below hold only this user's rows.
            contacts.UserKey = works.UserKey = args[0];
            contacts.BackendId = works.BackendId = "example";

            var contact = new Contact { ClientId = 1, Surname = args[1] };
            await contacts.SaveTaskAsync(contact);
            // The work refers to the contact by its Id, which is only filled in once the contact's
            // save has returned.
            var work = new Work { ClientId = 1, Title = args[2], ContactId = contact.Id };
            await works.SaveTaskAsync(work);
            Console.WriteLine("Saved contact " + contact.Id + " and work " + work.Id);
            Console.WriteLine("Contacts: " + string.Join(", ", (await contacts.GetAllContactsAsync()).Select(c => c.Surname)));
            Console.WriteLine("Works: " + string.Join(", ", (await works.GetAllWorksAsync()).Select(w => w.Title)));
            Console.WriteLine("Backend time: " + await DateTimeManager.DefaultManager.GetDbServerDateTime());

            var storage = new Storage(args[0]);
            var blobName = Path.GetFileName(args[3]);
            // The user key serves as the blob container, and only the file name of the source
            // becomes the blob name.
            await storage.UploadBlobInContainerAsync(args[3], args[0], blobName, CancellationToken.None);
            // The copy goes to the temp folder under a "downloaded-" prefix, so it does not
            // overwrite the source when that lies in the temp folder too.
            var copy = Path.Combine(Path.GetTempPath(), "downloaded-" + blobName);
            await storage.DownloadBlobFromContainerAsync(args[0], blobName, copy, CancellationToken.None);
            Console.WriteLine("Uploaded and downloaded " + blobName + ": " + new FileInfo(copy).Length + " bytes in " + copy);
            await storage.DeleteBlobFromContainerAsync(args[0], blobName, CancellationToken.None);

            // The work goes before the contact it refers to, the reverse of the order they were
            // saved in.
            await works.DeleteAsync(work);
            await contacts.DeleteAsync(contact);
            Console.WriteLine("Deleted; contacts left: " + (await contacts.GetAllContactsAsync()).Count);
            return 0;
        }
        catch (Exception ex)
        {
            // Any failure, from the backend or from file access, is reported by its message alone
            // and ends with exit code 1.
            Console.WriteLine("Error: " + ex.Message);
            return 1;
        }
    }
}
