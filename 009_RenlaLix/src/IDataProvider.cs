using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace RenlaLix
{
    //This attribute is optional but it causes type ID's to be generated
    //based on the interface's properties.  
    //http://msdn.microsoft.com/en-us/library/ms221255(v=vs.80).aspx
    [System.Runtime.InteropServices.TypeIdentifierAttribute()] 
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.GuidAttribute("58451B0E-10A7-44E4-B91A-A06E42A95575")]
    public interface IDataProvider
    {
        /// <summary>
        /// Key for the cached download of the given keys. Requests whose keys yield the same string
        /// can share one download.
        /// </summary>
        string GetDataKey(IList<string> keys);

        /// <summary>
        /// Parses the downloaded file into values for the given keys, filling the caller's
        /// dictionary.
        /// </summary>
        int GetDataFromFile(IList<string> keys, IDictionary<string, object> values, string fileName);

        string GetDataUrl(IList<string> keys);
    }
}
