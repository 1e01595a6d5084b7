// The data source's request and reply types (not in the repository; written from DataSource_Access and the event
// arguments): the web service answers a request with {"requestType": …, "returnStatus": …} as JSON.
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace Calvobex.GoogleMap.SupportClasses
{
    public enum ReturnStatusEnum { success, errorWithIternetConnection, errorWithUnknownReasons }

    /// <summary>The kind of a data-source request; a reply counts only for the request of its kind.</summary>
    public class DataSourceRequestType
    {
        public string requestType { get; set; }
        public DataSourceRequestType(string requestType) { this.requestType = requestType; }
    }

    public class DataSourceReturnStatus
    {
        public bool success { get; set; }
        public ReturnStatusEnum returnStatusEnum { get; set; }
        public string requestType { get; set; }

        public DataSourceReturnStatus(bool success, ReturnStatusEnum returnStatusEnum)
        {
            this.success = success;
            this.returnStatusEnum = returnStatusEnum;
        }
    }

    internal static class DataSource_Encode_and_Decode
    {
        /// <summary>The service's reply; null where it is not a reply of that form.</summary>
        internal static DataSourceReturnStatus decode_the_return_information(string reply)
        {
            if (!(new JavaScriptSerializer().DeserializeObject(reply ?? "") is IDictionary<string, object> values)
                || !values.TryGetValue("requestType", out var type) || !values.TryGetValue("returnStatus", out var status)) return null;
            var returnStatus = (ReturnStatusEnum)System.Enum.Parse(typeof(ReturnStatusEnum), status.ToString());
            return new DataSourceReturnStatus(returnStatus == ReturnStatusEnum.success, returnStatus) { requestType = type as string };
        }
    }
}
