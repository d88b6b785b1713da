/*
 * Checks that a given list of property names covers every public writable instance property of T,
 * and throws with a descriptive message when any are left out. The constructor works out the
 * uncovered names once, and Enforce reports them each time it is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Zalbevio.Remark.DeepCloning
{
	public class DeepCloneInvariant<T> where T : class, IDeepCloneable<T>
	{
		private List<string> MissingProperties { get; set; } = new List<string>();

		public DeepCloneInvariant(
			IEnumerable<string> expectedPropertyNames)
		{
			var writableProperties = typeof(T)
				.GetProperties(BindingFlags.Public | BindingFlags.Instance)
				.Where(p => p.CanWrite)
				.Select(p => p.Name);

			// Each writable property is checked against expectedPropertyNames; for example, if T
			// has Id and Name and the expected names are {"Id"}, the result is ["Name"].
			MissingProperties = writableProperties
				.Where(propertyName => !expectedPropertyNames.Contains(propertyName))
				.ToList();
		}

		public void Enforce()
		{
			if (MissingProperties.Any()) throw new InvalidOperationException(CreateErrorMessage());
		}

		private string CreateErrorMessage()
		{
			var typeName = typeof (T).Name;
			var msg =
				$"Assertion failed!\r\n\r\n{typeName}.DeepClone does not copy over the following properties: {string.Join(", ", MissingProperties)}.\r\n\r\nIf you added any of these properties to {typeName} recently, make sure you also update {typeName}.DeepClone to copy them over.\r\n";
			return msg;
		}
	}
}
