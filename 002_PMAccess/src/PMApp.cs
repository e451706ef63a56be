/*
 * Plain data for one licensed app: its id, its name, its expiry date and the date set for a
 * reminder.
 */
using System;

namespace PMAccess
{
    public class PMApp
    {
        public Int32 Id { get; set; }
        public String Name { get; set; }
        public DateTime ExpireDate { get; set; }
        public DateTime ExpireRemindMe { get; set; }

        public PMApp()
        {

        }
    }
}
