/*
 * Holds a sign-in account: the password hash, security stamp, lockout and two-factor fields, the
 * person's names and photo, a sign-out flag, and the records that refer to the user. The
 * constructor starts each of its thirteen collections as an empty HashSet, while the two single
 * references, AspNetUserLocations and AspNetUserServerSettings, start null. Other entities refer
 * to a user through a string UserId that matches Id.
 */
namespace PMAccess
{
    using System;
    using System.Collections.Generic;
    
    public class AspNetUsers
    {
        public AspNetUsers()
        {
            this.AspNetCompaniesNotifications = new HashSet<AspNetCompaniesNotifications>();
            this.AspNetLogins = new HashSet<AspNetLogins>();
            this.AspNetNotifications = new HashSet<AspNetNotifications>();
            this.AspNetSoftwaresNotifications = new HashSet<AspNetSoftwaresNotifications>();
            this.AspNetUserClaims = new HashSet<AspNetUserClaims>();
            this.AspNetUserLogins = new HashSet<AspNetUserLogins>();
            this.AspNetUserSettings = new HashSet<AspNetUserSettings>();
            this.AspNetUserSoftwares = new HashSet<AspNetUserSoftwares>();
            this.AspNetCompanies = new HashSet<AspNetCompanies>();
            this.AspNetRoles = new HashSet<AspNetRoles>();
            this.AspNetErrors = new HashSet<AspNetErrors>();
            this.AspNetUserTests = new HashSet<AspNetUserTests>();
            this.DataChangeRequests = new HashSet<DataChangeRequests>();
        }
    
        /// <summary>
        /// A string key; each UserId in the other entities here is a string as well.
        /// </summary>
        public string Id { get; set; }
        public string Email { get; set; }
        public bool EmailConfirmed { get; set; }
        public string PasswordHash { get; set; }
        public string SecurityStamp { get; set; }
        public string PhoneNumber { get; set; }
        public bool PhoneNumberConfirmed { get; set; }
        public bool TwoFactorEnabled { get; set; }
        /// <summary>
        /// LockoutEndDateUtc, LockoutEnabled and AccessFailedCount together hold the account's
        /// lockout state; the end time may be null.
        /// </summary>
        public Nullable<System.DateTime> LockoutEndDateUtc { get; set; }
        public bool LockoutEnabled { get; set; }
        public int AccessFailedCount { get; set; }
        public string UserName { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public byte[] UserPhoto { get; set; }
        /// <summary>
        /// A user-level sign-out flag and time, separate from the per-machine SignedOut fields on
        /// AspNetLogins.
        /// </summary>
        public bool SignedOut { get; set; }
        public Nullable<System.DateTime> SignedOutDate { get; set; }
    
        public virtual ICollection<AspNetCompaniesNotifications> AspNetCompaniesNotifications { get; set; }
        public virtual ICollection<AspNetLogins> AspNetLogins { get; set; }
        public virtual ICollection<AspNetNotifications> AspNetNotifications { get; set; }
        public virtual ICollection<AspNetSoftwaresNotifications> AspNetSoftwaresNotifications { get; set; }
        public virtual ICollection<AspNetUserClaims> AspNetUserClaims { get; set; }
        /// <summary>
        /// Single references, unlike the other relations: through these properties a user has at
        /// most one location link and one server-settings row.
        /// </summary>
        public virtual AspNetUserLocations AspNetUserLocations { get; set; }
        public virtual ICollection<AspNetUserLogins> AspNetUserLogins { get; set; }
        public virtual AspNetUserServerSettings AspNetUserServerSettings { get; set; }
        public virtual ICollection<AspNetUserSettings> AspNetUserSettings { get; set; }
        public virtual ICollection<AspNetUserSoftwares> AspNetUserSoftwares { get; set; }
        /// <summary>
        /// AspNetCompanies also holds its users as a collection, so users and companies form a
        /// two-way many-to-many link with no link class between them.
        /// </summary>
        public virtual ICollection<AspNetCompanies> AspNetCompanies { get; set; }
        public virtual ICollection<AspNetRoles> AspNetRoles { get; set; }
        public virtual ICollection<AspNetErrors> AspNetErrors { get; set; }
        public virtual ICollection<AspNetUserTests> AspNetUserTests { get; set; }
        public virtual ICollection<DataChangeRequests> DataChangeRequests { get; set; }
    }
}
