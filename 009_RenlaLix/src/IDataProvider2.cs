using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace RenlaLix
{
    /// <summary>
    /// ComImport with a fixed Guid means COM identifies this interface by that Guid, so the value
    /// must not change.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("58451B0E-10A7-44E4-B91A-A06E42A95578")]
    //This attribute is optional but it causes type ID's to be generated
    //based on the interface's properties.  
    //http://msdn.microsoft.com/en-us/library/ms221255(v=vs.80).aspx
    [System.Runtime.InteropServices.TypeIdentifierAttribute()] 
    public interface IDataProvider2 : RenlaLix.IDataProvider
    {
        /// <summary>
        /// Applies settings to the provider; called before its data methods are used.
        /// </summary>
        void Initialize(IDictionary<string, object> settings);
    }
}
