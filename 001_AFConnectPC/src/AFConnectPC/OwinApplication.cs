/*
 * Describes a handler that takes an environment dictionary and replies through either the respond
 * callback or the error callback.
 */
namespace AFConnectPC
{
	using System;
	using System.Collections.Generic;

	public delegate void OwinApplication(IDictionary<string, object> env, 
							Action<string, IDictionary<string, IList<string>>, IEnumerable<object>> respond, 
							Action<Exception> error);
}
