using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Linq;

namespace Quararex.Azure
{
    public class QuararexCloudDb : DbContext
    {
        // Your context has been configured to use a 'QuararexCloudDb' connection string from your application's 
        // configuration file (App.config or Web.config).
        // 
        // If you wish to target a different database and/or database provider, modify the 'QuararexCloudDb' 
        // connection string in the application configuration file.
        public QuararexCloudDb()
            : base("name=QuararexCloudDb")
        {
        }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            throw new UnintentionalCodeFirstException();
        }

        public virtual DbSet<Account> Accounts { get; set; }

        public virtual DbSet<Document> Documents { get; set; }

        public virtual DbSet<HangingPlanItem> HangingPlanItems { get; set; }

        public virtual DbSet<HangingPlan> HangingPlans { get; set; }

        public virtual DbSet<Contact> Contacts { get; set; }

        public virtual DbSet<Work> Works { get; set; }
    }

}
