/*
 * Event data for a finished login; isAuth tells whether it succeeded.
 */
using System;

namespace PMAccess
{
    public class LoginCompleteEventArgs : EventArgs
    {
        public Boolean isAuth { get; set; }
        
    }
}
