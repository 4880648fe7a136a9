/*
 * Wraps Azure blob storage so callers can upload a local file, download a blob to a local file, or
 * delete a blob by container and blob name. The constructor only records a default container name.
 * The client is built lazily from the "StorageConnectionString" setting on first use, and the
 * default container is fetched lazily and created if absent. Every public method resolves its
 * container through ContainerFor, so only the default container is ever auto-created; any other
 * named container must already exist.
 */
using System;
using System.Threading.Tasks;
using System.IO;
using System.Threading;

using Microsoft.WindowsAzure.Storage;
using Microsoft.WindowsAzure.Storage.Auth;
using Microsoft.WindowsAzure.Storage.Blob;

using Microsoft;
using Microsoft.Azure;

namespace Quararex.Azure
{
    public class Storage
    {
        /// <summary>
        /// Storage Container Name
        /// </summary>
        private string _containerName;

        /// <summary>
        /// CloudBlobClient
        /// </summary>
        private CloudBlobClient _blobClient;

        /// <summary>
        /// CloudBlobContainer
        /// </summary>
        private CloudBlobContainer _blobContainer;

        #region "プロパティ"

        /// <summary>
        /// BlobContainer名
        /// </summary>
        public string ContainerName
        {
            get { return this._containerName; }
            private set { this._containerName = value; }
        }

        /// <summary>
        /// BlobClient
        /// </summary>
        public CloudBlobClient BlobClient
        {
            get
            {
                // The client is built on the first access and then cached in the field, so the
                // connection string is read and parsed only once per instance.
                if (this._blobClient == null)
                {
                    this._blobClient = CreateBlobClient();
                }
                return this._blobClient;
            }
        }

        /// <summary>
        /// BlobContainer
        /// </summary>
        public CloudBlobContainer BlobContainer
        {
            get
            {
                // The first access makes a blocking CreateIfNotExists call. Blob-level public
                // access lets anyone read an individual blob by its URL, while listing the
                // container still needs credentials.
                if (this._blobContainer == null)
                {
                    // コンテナ取得
                    this._blobContainer = this.BlobClient.GetContainerReference(this.ContainerName);

                    // コンテナ未作成なら、コンテナ作成
                    this._blobContainer.CreateIfNotExists(BlobContainerPublicAccessType.Blob);
                }
                return this._blobContainer;
            }
        }

        #endregion

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="containerName"></param>
        public Storage(string containerName)
        {
            // The private setter is only used here, so the default container name is fixed for the
            // life of the instance.
            this.ContainerName = containerName;
        }

        /// <summary>
        /// StorageAccount取得
        /// </summary>
        /// <returns></returns>
        private CloudStorageAccount GetStorageAccount()
        {
            // Parse throws when the setting is missing or is not a valid storage connection
            // string, and the error surfaces on the first BlobClient access rather than in the
            // constructor.
            string storageConnectionString = Microsoft.Azure.CloudConfigurationManager.GetSetting("StorageConnectionString");
            return CloudStorageAccount.Parse(storageConnectionString);
        }

        /// <summary>
        /// BlobClient作成
        /// </summary>
        /// <returns></returns>
        private CloudBlobClient CreateBlobClient()
        {
            // Account取得
            CloudStorageAccount account = this.GetStorageAccount();

            // Blobクライアント作成
            return account.CreateCloudBlobClient();
        }

        /// <summary>
        /// The container of that name; BlobContainer, created when missing, for the constructor's.
        /// </summary>
        private CloudBlobContainer ContainerFor(string containerName)
        {
            // Example: after new Storage("images"), ContainerFor("images") returns BlobContainer,
            // creating it if needed. ContainerFor("other") returns a bare reference, and nothing
            // is created for it.
            return containerName == this.ContainerName ? this.BlobContainer : this.BlobClient.GetContainerReference(containerName);
        }

        /// <summary>
        /// アップロードする。
        /// </summary>
        /// <returns></returns>
        public async Task UploadBlobInContainerAsync(String localFilePath, String containerName, String blobName, CancellationToken ct)
        {
            CloudBlockBlob blockBlob = this.ContainerFor(containerName).GetBlockBlobReference(blobName);
            // OpenRead throws on a missing local file before any network call is made, and the
            // using block closes the file only after the upload task completes.
            using(var fileStream = System.IO.File.OpenRead(localFilePath))
            {
                // An existing blob with the same name is overwritten.
                await blockBlob.UploadFromStreamAsync(fileStream, ct);
            }
        }

        /// <summary>
        /// 削除する
        /// </summary>
        /// <returns></returns>
        public async Task DeleteBlobFromContainerAsync(String containerName, String blobName, CancellationToken ct)
        {
            // DeleteIfExistsAsync does not throw when the blob is absent, and its true/false
            // result is discarded.
            CloudBlockBlob blockBlob = this.ContainerFor(containerName).GetBlockBlobReference(blobName);

            // 削除する
            await blockBlob.DeleteIfExistsAsync(ct);
        }

        /// <summary>
        /// ダウンロードする
        /// </summary>
        /// <returns></returns>
        public async Task DownloadBlobFromContainerAsync(String containerName, String blobName, String downloadPath, CancellationToken ct)
        {
            // FileMode.Create creates the local file or truncates an existing one before the blob
            // contents are written.
            CloudBlockBlob blockBlob = this.ContainerFor(containerName).GetBlockBlobReference(blobName);

            // ダウンロードする
            await blockBlob.DownloadToFileAsync(downloadPath, FileMode.Create, ct);
        }

    }
}
