/*
 * Holds one report's components for the converter. LoadDocument passes the host to a
 * DesignerLoader, whose BeginLoad builds components through CreateComponent and ends with EndLoad,
 * which stores the root class name and raises LoadComplete on success. The nested HostContainer
 * gives each added component a HostSite, makes the first one the root, creates and initializes its
 * designer, and raises the change-service add and remove events around this. Transactions do
 * nothing, and a service this host has not registered is looked up in the parent container.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;

namespace DataDynamics.ActiveReports.Converter
{
	/// <summary>
	/// A designer host for one report: sites the components a loader creates, gives each its designer and
	/// answers services from its own container first and then from the converter's shared one.
	/// </summary>
	public class DesignerHost : IDesignerHost, IDesignerLoaderHost, IComponentChangeService, IDisposable
	{
		/// <summary>
		/// Created with the caller's container as parent, so services added here stay local unless
		/// added with promote set; Dispose disposes it.
		/// </summary>
		private readonly ServiceContainer services;
		private readonly HostContainer container;
		/// <summary>
		/// Maps each component to its designer; filled in HostContainer.Add and emptied in Remove
		/// and Dispose.
		/// </summary>
		private readonly Hashtable designers = new Hashtable();
		private DesignerLoader loader;
		/// <summary>
		/// Set to the first component added while none is set, and cleared when that component is
		/// removed.
		/// </summary>
		private IComponent rootComponent;
		/// <summary>
		/// Set by EndLoad; ConverterDesignerLoader passes the layout's Name attribute, or else the
		/// file name with spaces made underscores.
		/// </summary>
		private string rootClassName;
		/// <summary>
		/// True from LoadDocument until the loader calls EndLoad.
		/// </summary>
		private bool loading;

		public DesignerHost(ServiceContainer svc)
		{
			this.services = new ServiceContainer(svc);
			this.container = new HostContainer(this);
			this.services.AddService(typeof(IDesignerHost), this);
			this.services.AddService(typeof(IDesignerLoaderHost), this);
			this.services.AddService(typeof(IContainer), this.container);
			this.services.AddService(typeof(IComponentChangeService), this);
			// Every registration below goes into the host's own container, not the parent.
			this.services.AddService(typeof(ITypeDescriptorFilterService), new TypeDescriptorFilterService(this));
		}

		#region Loading

		/// <summary>Has the loader read its document into this host; LoadComplete follows EndLoad.</summary>
		public void LoadDocument(DesignerLoader loader)
		{
			// Kept so Reload can run the same loader again.
			this.loader = loader;
			this.loading = true;
			// ConverterDesignerLoader calls CreateComponent and then EndLoad before BeginLoad
			// returns, so loading is already false again here.
			loader.BeginLoad(this);
		}

		public void EndLoad(string baseClassName, bool successful, ICollection errorCollection)
		{
			// The error collection is not stored; ConverterDesignerLoader keeps its messages in
			// its own Errors list.
			this.loading = false;
			this.rootClassName = baseClassName;
			// A failed load raises nothing, yet the components created before the failure stay in
			// the container and the root stays set.
			if (successful && LoadComplete != null)
				LoadComplete(this, EventArgs.Empty);
		}

		public void Reload()
		{
			if (loader == null)
				return;
			// Destroying the root clears rootComponent, so the first component the reload creates
			// becomes the root again.
			if (rootComponent != null)
				DestroyComponent(rootComponent);
			LoadDocument(loader);
		}

		#endregion

		#region IDesignerHost

		public IContainer Container { get { return container; } }
		public bool InTransaction { get { return false; } }
		public bool Loading { get { return loading; } }
		public IComponent RootComponent { get { return rootComponent; } }
		public string RootComponentClassName { get { return rootClassName; } }
		public string TransactionDescription { get { return null; } }

		public event EventHandler Activated;
		public event EventHandler Deactivated;
		public event EventHandler LoadComplete;
		public event DesignerTransactionCloseEventHandler TransactionClosed;
		public event DesignerTransactionCloseEventHandler TransactionClosing;
		public event EventHandler TransactionOpened;
		public event EventHandler TransactionOpening;

		/// <summary>Makes this the active designer: hosts that track the active report follow it.</summary>
		public void Activate()
		{
			if (Activated != null)
				Activated(this, EventArgs.Empty);
		}

		public void Deactivate()
		{
			if (Deactivated != null)
				Deactivated(this, EventArgs.Empty);
		}

		/// <summary>
		/// Passing a null name gives the component a site with no name.
		/// </summary>
		public IComponent CreateComponent(Type componentClass)
		{
			return CreateComponent(componentClass, null);
		}

		/// <summary>The first component created becomes the root; each gets a site named name.</summary>
		public IComponent CreateComponent(Type componentClass, string name)
		{
			// The type needs a public parameterless constructor for Activator to build it.
			IComponent component = (IComponent)Activator.CreateInstance(componentClass);
			// Runs HostContainer.Add below, which sites the component, may make it the root and
			// gives it a designer.
			container.Add(component, name);
			return component;
		}

		public DesignerTransaction CreateTransaction() { return CreateTransaction(null); }
		/// <summary>
		/// Commit and cancel do nothing; a null description becomes an empty string.
		/// </summary>
		public DesignerTransaction CreateTransaction(string description) { return new HostTransaction(description); }

		public void DestroyComponent(IComponent component)
		{
			// The designer is disposed inside Remove, before the component itself is disposed
			// here.
			container.Remove(component);
			component.Dispose();
		}

		public IDesigner GetDesigner(IComponent component)
		{
			// Components whose type names no designer have no entry and get null.
			return component == null ? null : designers[component] as IDesigner;
		}

		public Type GetType(string typeName)
		{
			// A registered ITypeResolutionService decides alone; without one, Type.GetType is
			// tried, then the engine's own assembly by full name, such as
			// DataDynamics.ActiveReports.Label.
			ITypeResolutionService resolver = GetService(typeof(ITypeResolutionService)) as ITypeResolutionService;
			if (resolver != null)
				return resolver.GetType(typeName);
			Type type = Type.GetType(typeName);
			return type ?? typeof(ActiveReport3).Assembly.GetType(typeName);
		}

		#endregion

		#region IServiceContainer

		public object GetService(Type serviceType) { return services.GetService(serviceType); }
		public void AddService(Type serviceType, object serviceInstance) { services.AddService(serviceType, serviceInstance); }
		/// <summary>
		/// With promote true, ServiceContainer adds the service to the parent container as well,
		/// where other hosts sharing that parent can find it.
		/// </summary>
		public void AddService(Type serviceType, object serviceInstance, bool promote) { services.AddService(serviceType, serviceInstance, promote); }
		public void AddService(Type serviceType, ServiceCreatorCallback callback) { services.AddService(serviceType, callback); }
		public void AddService(Type serviceType, ServiceCreatorCallback callback, bool promote) { services.AddService(serviceType, callback, promote); }
		public void RemoveService(Type serviceType) { services.RemoveService(serviceType); }
		public void RemoveService(Type serviceType, bool promote) { services.RemoveService(serviceType, promote); }

		#endregion

		#region IComponentChangeService

		/// <summary>
		/// Adding, Added, Removing and Removed are raised by HostContainer, Rename by HostSite;
		/// only Changed and Changing come from the two methods below.
		/// </summary>
		public event ComponentEventHandler ComponentAdded;
		public event ComponentEventHandler ComponentAdding;
		public event ComponentChangedEventHandler ComponentChanged;
		public event ComponentChangingEventHandler ComponentChanging;
		public event ComponentEventHandler ComponentRemoved;
		public event ComponentEventHandler ComponentRemoving;
		public event ComponentRenameEventHandler ComponentRename;

		public void OnComponentChanged(object component, MemberDescriptor member, object oldValue, object newValue)
		{
			if (ComponentChanged != null)
				ComponentChanged(this, new ComponentChangedEventArgs(component, member, oldValue, newValue));
		}

		public void OnComponentChanging(object component, MemberDescriptor member)
		{
			if (ComponentChanging != null)
				ComponentChanging(this, new ComponentChangingEventArgs(component, member));
		}

		#endregion

		public void Dispose()
		{
			// Designers are disposed and dropped before the container disposes the components they
			// were built for.
			foreach (IDesigner designer in designers.Values)
				designer.Dispose();
			designers.Clear();
			container.Dispose();
			services.Dispose();
			rootComponent = null;
		}

		#region Container and sites

		private class HostContainer : Container
		{
			private readonly DesignerHost host;
			public HostContainer(DesignerHost host) { this.host = host; }

			/// <summary>
			/// Order of steps: ComponentAdding, siting through base.Add and CreateSite, root
			/// assignment, designer creation, ComponentAdded.
			/// </summary>
			public override void Add(IComponent component, string name)
			{
				if (host.ComponentAdding != null) host.ComponentAdding(host, new ComponentEventArgs(component));
				base.Add(component, name);
				if (host.rootComponent == null)
					host.rootComponent = component;
				// The root takes its root designer, the others an ordinary one, as their types name them.
				IDesigner designer = component == host.rootComponent
					? TypeDescriptor.CreateDesigner(component, typeof(IRootDesigner))
					: TypeDescriptor.CreateDesigner(component, typeof(IDesigner));
				// A null designer leaves the component without an entry, so GetDesigner returns
				// null for it.
				if (designer != null)
				{
					// Stored before Initialize runs, so GetDesigner already returns this designer
					// while it initializes.
					host.designers[component] = designer;
					designer.Initialize(component);
				}
				if (host.ComponentAdded != null) host.ComponentAdded(host, new ComponentEventArgs(component));
			}

			public override void Remove(IComponent component)
			{
				if (host.ComponentRemoving != null) host.ComponentRemoving(host, new ComponentEventArgs(component));
				// The designer goes first, while the component is still sited in the container.
				IDesigner designer = host.designers[component] as IDesigner;
				if (designer != null)
				{
					host.designers.Remove(component);
					designer.Dispose();
				}
				// Clearing the root lets the next component added become the root.
				if (component == host.rootComponent)
					host.rootComponent = null;
				base.Remove(component);
				if (host.ComponentRemoved != null) host.ComponentRemoved(host, new ComponentEventArgs(component));
			}

			/// <summary>
			/// Called by base.Add for each component, so every component is sited with a HostSite.
			/// </summary>
			protected override ISite CreateSite(IComponent component, string name)
			{
				return new HostSite(host, component, this, name);
			}
		}

		/// <summary>
		/// Reports DesignMode as always true and answers ISite with itself; every other service
		/// request goes to the host.
		/// </summary>
		private class HostSite : ISite
		{
			private readonly DesignerHost host;
			private string name;
			public HostSite(DesignerHost host, IComponent component, IContainer container, string name)
			{
				this.host = host; Component = component; Container = container; this.name = name;
			}
			public IComponent Component { get; private set; }
			public IContainer Container { get; private set; }
			public bool DesignMode { get { return true; } }
			public string Name
			{
				get { return name; }
				set
				{
					// Renaming raises ComponentRename with the old and new name; the container is
					// not consulted.
					string old = name;
					name = value;
					if (host.ComponentRename != null) host.ComponentRename(host, new ComponentRenameEventArgs(Component, old, value));
				}
			}
			public object GetService(Type serviceType)
			{
				return serviceType == typeof(ISite) ? this : host.GetService(serviceType);
			}
		}

		/// <summary>
		/// A transaction that records nothing, because the host never tracks changes.
		/// </summary>
		private class HostTransaction : DesignerTransaction
		{
			public HostTransaction(string description) : base(description ?? string.Empty) { }
			protected override void OnCancel() { }
			protected override void OnCommit() { }
		}

		#endregion
	}
}
