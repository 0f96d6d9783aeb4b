/*
 * Passes type-descriptor filtering for a component on to the designer the host holds for it, but
 * only when that designer implements IDesignerFilter. Each filter method runs the designer's
 * pre-filter and then post-filter step on the same dictionary, which is changed in place, and
 * returns true. With no such designer the dictionary is left untouched and false is returned.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace DataDynamics.ActiveReports.Converter
{
	internal class TypeDescriptorFilterService : ITypeDescriptorFilterService
	{
		public IDesignerHost host;
		public TypeDescriptorFilterService(IDesignerHost host)
		{
			this.host = host;
		}

		private IDesignerFilter GetDesignerFilter(IComponent component)
		{
			// The as-cast gives null when there is no designer or it does not filter, and callers
			// treat that as nothing to do.
			return host.GetDesigner(component) as IDesignerFilter;
		}

		#region ITypeDescriptorFilterService Members

		public bool FilterProperties(IComponent component, System.Collections.IDictionary properties)
		{
			IDesignerFilter filter = GetDesignerFilter(component);
			if (filter != null)
			{
				filter.PreFilterProperties(properties);
				filter.PostFilterProperties(properties);
				return true;
			}

			return false;
		}

		public bool FilterAttributes(IComponent component, System.Collections.IDictionary attributes)
		{
			IDesignerFilter filter = GetDesignerFilter(component);
			if (filter != null)
			{
				filter.PreFilterAttributes(attributes);
				filter.PostFilterAttributes(attributes);
				return true;
			}

			return false;
		}

		public bool FilterEvents(IComponent component, System.Collections.IDictionary events)
		{
			IDesignerFilter filter = GetDesignerFilter(component);
			if (filter != null)
			{
				filter.PreFilterEvents(events);
				filter.PostFilterEvents(events);
				return true;
			}

			return false;
		}

		#endregion
	}
}
