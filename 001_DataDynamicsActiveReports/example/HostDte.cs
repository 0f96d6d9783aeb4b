// The host's automation model (what EnvDTE and VSLangProj describe) over a solution folder on disk: each sub-folder
// with a .csproj or .vbproj is a project; its items and references are read from and written back to that file.
// Deleting an item deletes its file, as the development environment does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using EnvDTE;
using VSLangProj;

namespace DataDynamicsActiveReports.Example
{
    /// <summary>
    /// HostProject.Kind, HostProject.Language and HostItem.Kind return these strings. A project's
    /// kind is chosen only by its file extension, and an item's kind only by whether it is a
    /// folder.
    /// </summary>
    public static class Kinds
    {
        public const string CSharpProject = "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}", VBProject = "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}";
        public const string File = "{6BB5F8EE-4483-11D3-8BCF-00C04F8EC28C}", Folder = "{6BB5F8EF-4483-11D3-8BCF-00C04F8EC28C}";
        public const string CSharp = "{B5E9BD34-6D3E-4B5D-925E-8A43B79820B4}", VB = "{B5E9BD33-6D3E-4B5D-925E-8A43B79820B4}";
    }

    /// <summary>
    /// One HostDte object stands behind DTE, Documents, Windows, Window, OutputWindow and
    /// OutputWindowPane, so a call made through any of them must match a public member here. For
    /// example, OutputString on the pane ends up appending to Output. Output, Commands and
    /// SaveAllCount record what the package did, so the caller can inspect it afterwards.
    /// </summary>
    public class HostDte
    {
        public readonly HostSolution HostSolution;
        /// <summary>
        /// Collects pane output in the order it was written, and nothing here ever clears it.
        /// </summary>
        public readonly StringBuilder Output = new StringBuilder();
        public readonly List<string> Commands = new List<string>();
        /// <summary>
        /// Counts every SaveAll call, whether it came directly or through
        /// ExecuteCommand("File.SaveAll").
        /// </summary>
        public int SaveAllCount;

        public HostDte(string solutionDir)
        {
            // Com is the DTE proxy that HostServices registers, and every call on it is dispatched
            // by name to this object.
            Com = ComObject.As<DTE>(this);
            HostSolution = new HostSolution(this, solutionDir);
        }

        public DTE Com { get; private set; }
        public string Version { get { return "8.0"; } }
        public Solution Solution { get { return HostSolution.Com; } }
        /// <summary>
        /// Only the first project in folder order is reported as active. The result is an array
        /// with at most one Project, and it is empty when the solution has no projects.
        /// </summary>
        public object ActiveSolutionProjects { get { return HostSolution.Projects.Select(p => p.Com).Take(1).ToArray(); } }
        /// <summary>
        /// Documents, Windows, Object and ActivePane each wrap this same object in a fresh proxy. A
        /// member they lack throws NotImplementedException when called.
        /// </summary>
        public Documents Documents { get { return ComObject.As<Documents>(this); } }
        /// <summary>
        /// Rewrites every project file, even if nothing changed, because Save rebuilds each file's
        /// ItemGroups from memory.
        /// </summary>
        public void SaveAll() { SaveAllCount++; foreach (var p in HostSolution.Projects) p.Save(); }
        public EnvDTE.Windows Windows { get { return ComObject.As<EnvDTE.Windows>(this); } }
        // Windows.Item: the output window is the one window this host has.
        public Window Item(object index) { return (string)index == EnvDTE.Constants.vsWindowKindOutput ? ComObject.As<Window>(this) : null; }
        public object Object { get { return ComObject.As<OutputWindow>(this); } }
        public OutputWindowPane ActivePane { get { return ComObject.As<OutputWindowPane>(this); } }
        public void OutputString(string text) { Output.Append(text); }
        /// <summary>
        /// Only the exact, case-sensitive name "File.SaveAll" is accepted. The name is recorded
        /// after the save, so a save that throws leaves Commands unchanged. Any other name throws
        /// ArgumentException.
        /// </summary>
        public void ExecuteCommand(string commandName, string commandArgs)
        {
            if (commandName == "File.SaveAll") { SaveAll(); Commands.Add(commandName); return; }
            throw new ArgumentException("Command \"" + commandName + "\" is not valid.");
        }
    }

    /// <summary>
    /// Projects are discovered once, in the constructor. Each sub-folder of dir is scanned in
    /// sorted path order, and inside a folder its .csproj files come before its .vbproj files.
    /// Project files directly in dir, or deeper than one level, are never found, and neither are
    /// files added to disk later.
    /// </summary>
    public class HostSolution
    {
        public readonly HostDte Dte;
        public readonly List<HostProject> Projects;
        /// <summary>
        /// Holds the enum's default value until the first Build call, after which it is always
        /// vsBuildStateDone.
        /// </summary>
        public vsBuildState BuildState { get; private set; }
        /// <summary>
        /// Number of projects that failed in the last Build; it is 0 when every listed file exists.
        /// </summary>
        public int LastBuildInfo { get; private set; }
        public int BuildCount;

        public HostSolution(HostDte dte, string dir)
        {
            Dte = dte;
            Com = ComObject.As<Solution>(this);
            Projects = Directory.GetDirectories(dir).OrderBy(d => d)
                .SelectMany(d => Directory.GetFiles(d, "*.csproj").Concat(Directory.GetFiles(d, "*.vbproj")))
                .Select(f => new HostProject(this, f)).ToList();
        }

        public Solution Com { get; private set; }
        /// <summary>
        /// The accessor form of Solution.Projects. The Projects proxy also wraps this object, so
        /// Count and GetEnumerator below serve both the Solution and its Projects collection.
        /// </summary>
        public EnvDTE.Projects get_Projects() { return ComObject.As<EnvDTE.Projects>(this); }
        public int Count { get { return Projects.Count; } }
        /// <summary>
        /// Enumerates a snapshot list, so changing Projects during the loop does not disturb it.
        /// </summary>
        public IEnumerator GetEnumerator() { return Projects.Select(p => p.Com).ToList().GetEnumerator(); }
        /// <summary>
        /// SolutionBuild and SolutionConfiguration calls land here too: Build answers
        /// SolutionBuild, and Activate answers the configuration.
        /// </summary>
        public SolutionBuild SolutionBuild { get { return ComObject.As<SolutionBuild>(this); } }
        public SolutionConfiguration ActiveConfiguration { get { return ComObject.As<SolutionConfiguration>(this); } }
        public void Activate() { }

        /// <summary>Builds every project: one fails when a file it lists is missing on disk.</summary>
        public void Build(bool waitForBuildToFinish)
        {
            // Counts each call. waitForBuildToFinish is ignored because the build finishes before
            // Build returns.
            BuildCount++;
            // AllItems includes nested items, and folders are skipped. For example, with three
            // projects where only one lists a missing rpt.cs, LastBuildInfo becomes 1.
            LastBuildInfo = Projects.Count(p => p.AllItems().Any(i => !i.IsFolder && !File.Exists(i.Path)));
            BuildState = vsBuildState.vsBuildStateDone;
        }
    }

    /// <summary>
    /// Keeps the project file's XDocument loaded for the object's lifetime. The constructor reads
    /// References and Items from it, and Save writes the in-memory lists back over every ItemGroup.
    /// Changes made to the file on disk after loading are therefore lost at the next Save.
    /// </summary>
    public class HostProject
    {
        public readonly HostSolution Solution;
        public readonly string FilePath, Dir;
        public readonly HostItems Items;
        public readonly List<string> References = new List<string>();
        private readonly XDocument document;

        public HostProject(HostSolution solution, string file)
        {
            Solution = solution;
            // A full path makes Dir absolute, so every item path built with Path.Combine(Dir, ...)
            // is absolute, which Relative relies on.
            FilePath = Path.GetFullPath(file);
            Dir = Path.GetDirectoryName(FilePath);
            // Two proxies wrap this one object, so Project calls and VSProject calls (References,
            // Project) are both answered by members here.
            Com = ComObject.As<Project>(this);
            VSProject = ComObject.As<VSProject>(this);
            Items = new HostItems(this, null);
            document = XDocument.Load(FilePath);
            // Collects every element whose parent is an ItemGroup and that has an Include
            // attribute. Elements using only Remove or Update are skipped.
            var elements = document.Descendants().Where(e => e.Parent != null && e.Parent.Name.LocalName == "ItemGroup" && e.Attribute("Include") != null).ToList();
            References.AddRange(elements.Where(e => e.Name.LocalName == "Reference").Select(e => (string)e.Attribute("Include")));
            var items = elements.Where(e => e.Name.LocalName != "Reference").ToList();
            // The first pass adds only items without DependentUpon, so their owners already exist
            // when the second pass looks them up.
            foreach (var e in items.Where(e => e.Element(e.Name.Namespace + "DependentUpon") == null))
                Items.Add(new HostItem(this, Path.Combine(Dir, (string)e.Attribute("Include")), e.Name.LocalName == "Folder"));
            foreach (var e in items.Where(e => e.Element(e.Name.Namespace + "DependentUpon") != null))
            {
                // Find matches by file name alone, case-insensitively and at any depth. For
                // example, Form1.resx with DependentUpon Form1.cs becomes a child of Form1.cs.
                // When no owner is found, the item is placed at the top level. Items from this
                // pass are never folders.
                var owner = Items.Find((string)e.Element(e.Name.Namespace + "DependentUpon"));
                (owner == null ? Items : owner.Children).Add(new HostItem(this, Path.Combine(Dir, (string)e.Attribute("Include")), false));
            }
        }

        public Project Com { get; private set; }
        public VSProject VSProject { get; private set; }
        /// <summary>
        /// EndsWith is case-sensitive here, so a file ending in ".CSPROJ" is treated as VB.
        /// </summary>
        public bool IsCSharp { get { return FilePath.EndsWith(".csproj"); } }
        public string Name { get { return Path.GetFileNameWithoutExtension(FilePath); } }
        public string Kind { get { return IsCSharp ? Kinds.CSharpProject : Kinds.VBProject; } }
        public string FileName { get { return FilePath; } }
        public string FullName { get { return FilePath; } }
        public ProjectItems ProjectItems { get { return Items.Com; } }
        public object Object { get { return VSProject; } }
        public CodeModel CodeModel { get { return ComObject.As<CodeModel>(this); } }
        public string Language { get { return IsCSharp ? Kinds.CSharp : Kinds.VB; } }
        /// <summary>
        /// Built fresh from the document on every get. For C:\s\CsReports\CsReports.csproj with no
        /// RootNamespace, this gives DefaultNamespace "CsReports" and FullPath "C:\s\CsReports\"
        /// with a trailing separator.
        /// </summary>
        public EnvDTE.Properties Properties
        {
            get
            {
                var ns = document.Root.Name.Namespace;
                return new HostProperties(new Dictionary<string, object> {
                    { "DefaultNamespace", (string)document.Root.Descendants(ns + "RootNamespace").FirstOrDefault() ?? Name },
                    { "FullPath", Dir + Path.DirectorySeparatorChar } }).Com;
            }
        }
        /// <summary>
        /// Returns a new wrapper each call, but all wrappers read and write the same References
        /// list.
        /// </summary>
        public VSLangProj.References get_References() { return new HostReferences(this).Com; }
        public Project get_Project() { return Com; }

        public IEnumerable<HostItem> AllItems() { return Items.All(); }

        /// <summary>Writes the project's references and items back to its project file.</summary>
        public void Save()
        {
            // Removes every ItemGroup under the root, whatever it held, and appends one new group:
            // references first, then items in depth-first order. Any item metadata other than
            // DependentUpon is not written back.
            var ns = document.Root.Name.Namespace;
            document.Root.Elements(ns + "ItemGroup").Remove();
            var group = new XElement(ns + "ItemGroup", References.Select(r => new XElement(ns + "Reference", new XAttribute("Include", r))));
            foreach (var item in AllItems())
            {
                string ext = Path.GetExtension(item.Path).ToLowerInvariant();
                // The tag comes from the extension alone. For example, "rptSales.rpx" becomes
                // EmbeddedResource and "logo.png" becomes Content, so an item that was read as
                // None is saved as Content.
                string tag = item.IsFolder ? "Folder" : ext == ".cs" || ext == ".vb" ? "Compile" : ext == ".rpx" || ext == ".resx" ? "EmbeddedResource" : "Content";
                var e = new XElement(ns + tag, new XAttribute("Include", Relative(item.Path)));
                // Only the owner's file name is written, which matches how the constructor finds
                // owners by name.
                if (item.Owner != null) e.Add(new XElement(ns + "DependentUpon", Path.GetFileName(item.Owner.Path)));
                group.Add(e);
            }
            document.Root.Add(group);
            document.Save(FilePath);
        }

        /// <summary>
        /// path must start with Dir plus one separator. For example, "C:\s\P\a\b.cs" with Dir
        /// "C:\s\P" gives "a\b.cs".
        /// </summary>
        public string Relative(string path) { return path.Substring(Dir.Length + 1); }
    }

    /// <summary>
    /// Each collection holds one level: either the project's top level (OwnerItem null) or one
    /// item's Children. List holds direct members only, and All flattens the tree depth-first.
    /// </summary>
    public class HostItems
    {
        public readonly HostProject Project;
        public readonly HostItem OwnerItem;
        public readonly List<HostItem> List = new List<HostItem>();

        public HostItems(HostProject project, HostItem owner) { Project = project; OwnerItem = owner; Com = ComObject.As<ProjectItems>(this); }

        public ProjectItems Com { get; private set; }
        /// <summary>
        /// Sets Owner and Collection, which Remove relies on later. Add does not check for
        /// duplicates.
        /// </summary>
        public void Add(HostItem item) { item.Owner = OwnerItem; item.Collection = this; List.Add(item); }
        /// <summary>
        /// Searches depth-first through nested items and returns the first file-name match.
        /// </summary>
        public HostItem Find(string name) { return All().FirstOrDefault(i => string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase)); }
        public IEnumerable<HostItem> All() { return List.SelectMany(i => new[] { i }.Concat(i.Children.All())); }

        /// <summary>
        /// Count and the enumerator cover direct members only; nested items are reached through
        /// each item's ProjectItems.
        /// </summary>
        public int Count { get { return List.Count; } }
        public Project ContainingProject { get { return Project.Com; } }
        public IEnumerator GetEnumerator() { return List.Select(i => i.Com).ToList().GetEnumerator(); }

        /// <summary>By 1-based position or by name; a name that is not here throws, as the environment's does.</summary>
        public ProjectItem Item(object index)
        {
            // An integer index is 1-based, so 1 means List[0]. A name is matched only among direct
            // members, unlike Find.
            HostItem item = index is int ? List[(int)index - 1] : List.FirstOrDefault(i => string.Equals(i.Name, (string)index, StringComparison.OrdinalIgnoreCase));
            if (item == null) throw new ArgumentException("No item " + index);
            return item.Com;
        }

        /// <summary>
        /// Lists the file where it already is, without copying it, and saves the project file
        /// immediately. The item's Owner becomes this collection's owner, so the saved element gets
        /// a DependentUpon.
        /// </summary>
        public ProjectItem AddFromFile(string fileName)
        {
            var item = new HostItem(Project, Path.GetFullPath(fileName), false);
            Add(item);
            Project.Save();
            return item.Com;
        }

        public ProjectItem AddFromTemplate(string fileName, string name)
        {
            // The copy goes into the project folder for the top level, or into the owner's folder
            // for a nested collection, and overwrites any existing file. For example, ("t.rpx",
            // "rptNew.rpx") at the top level copies to Dir\rptNew.rpx.
            string path = Path.Combine(OwnerItem == null ? Project.Dir : Path.GetDirectoryName(OwnerItem.Path), name);
            File.Copy(fileName, path, true);
            return AddFromFile(path);
        }

        public ProjectItem AddFolder(string name, string kind)
        {
            // The folder is always created under the project folder, even when called on a nested
            // collection. kind is ignored, and CreateDirectory does not fail if the folder already
            // exists.
            var item = new HostItem(Project, Path.Combine(Project.Dir, name), true);
            Directory.CreateDirectory(item.Path);
            Add(item);
            Project.Save();
            return item.Com;
        }
    }

    /// <summary>
    /// Path is absolute. Owner and Collection are set only by HostItems.Add, so Remove and Delete
    /// need the item to have been added first.
    /// </summary>
    public class HostItem
    {
        public readonly HostProject Project;
        public readonly string Path;
        public readonly bool IsFolder;
        public readonly HostItems Children;
        public HostItem Owner;
        public HostItems Collection;

        public HostItem(HostProject project, string path, bool isFolder)
        {
            Project = project; Path = path; IsFolder = isFolder;
            Com = ComObject.As<ProjectItem>(this);
            Children = new HostItems(project, this);
        }

        public ProjectItem Com { get; private set; }
        public string Name { get { return System.IO.Path.GetFileName(Path); } }
        public string Kind { get { return IsFolder ? Kinds.Folder : Kinds.File; } }
        /// <summary>
        /// Returns the same path for every index.
        /// </summary>
        public string get_FileNames(short index) { return Path; }
        public EnvDTE.Properties Properties { get { return new HostProperties(new Dictionary<string, object> { { "FullPath", Path }, { "FileName", Name } }).Com; } }
        public ProjectItems ProjectItems { get { return Children.Com; } }
        public Project ContainingProject { get { return Project.Com; } }

        /// <summary>Takes the item out of its project and deletes its file.</summary>
        public void Delete()
        {
            // The project file is saved without the item before its file is deleted, so a delete
            // that fails leaves the item already taken out of the project.
            Remove();
            if (IsFolder) Directory.Delete(Path, true); else File.Delete(Path);
        }

        public void Remove()
        {
            Collection.List.Remove(this);
            // Children move up into this item's collection and take that collection's owner. On
            // the next save they depend on the grandparent, or on nothing at the top level.
            foreach (var child in Children.List.ToList()) Collection.Add(child);
            Project.Save();
        }
    }

    /// <summary>
    /// Holds a fixed set of name/value pairs. Lookup is by exact, case-sensitive name, and an
    /// unknown name throws ArgumentException. Setting Value on a returned Property changes only
    /// that HostProperty, never the project.
    /// </summary>
    public class HostProperties
    {
        private readonly Dictionary<string, object> values;
        public HostProperties(Dictionary<string, object> values) { this.values = values; Com = ComObject.As<EnvDTE.Properties>(this); }
        public EnvDTE.Properties Com { get; private set; }
        public Property Item(object index)
        {
            object value;
            if (!values.TryGetValue((string)index, out value)) throw new ArgumentException("No property " + index);
            return ComObject.As<Property>(new HostProperty((string)index, value));
        }
        public int Count { get { return values.Count; } }
    }

    public class HostProperty
    {
        public HostProperty(string name, object value) { Name = name; Value = value; }
        public string Name { get; private set; }
        public object Value { get; set; }
    }

    /// <summary>
    /// A live view over the project's References list. Each member access builds a new
    /// HostReference proxy.
    /// </summary>
    public class HostReferences
    {
        private readonly HostProject project;
        public HostReferences(HostProject project) { this.project = project; Com = ComObject.As<VSLangProj.References>(this); }
        public VSLangProj.References Com { get; private set; }
        public int Count { get { return project.References.Count; } }
        public IEnumerator GetEnumerator() { return project.References.ToList().Select(r => new HostReference(project, r).Com).ToList().GetEnumerator(); }
        /// <summary>
        /// 1-based: index 1 returns References[0].
        /// </summary>
        public Reference Item(object index) { return new HostReference(project, project.References[(int)index - 1]).Com; }
        public Reference Find(string bstrIdentity) { var r = project.References.FirstOrDefault(x => HostReference.NameOf(x) == bstrIdentity); return r == null ? null : new HostReference(project, r).Com; }

        /// <summary>Adds an assembly by name or path, once; the project file is saved.</summary>
        public Reference Add(string bstrPath)
        {
            if (!project.References.Contains(bstrPath)) project.References.Add(bstrPath);
            project.Save();
            return new HostReference(project, bstrPath).Com;
        }
    }

    public class HostReference
    {
        private readonly HostProject project;
        private readonly string include;
        public HostReference(HostProject project, string include) { this.project = project; this.include = include; Com = ComObject.As<Reference>(this); }
        public static string NameOf(string include)
        {
            // Keeps the text before the first comma and drops a ".dll" suffix along with any
            // folders. For example, "lib\Foo.dll" gives "Foo", and "System.Xml, Culture=neutral"
            // gives "System.Xml".
            string name = include.Split(',')[0];
            return name.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) ? System.IO.Path.GetFileNameWithoutExtension(name) : name;
        }
        public Reference Com { get; private set; }
        public string Name { get { return NameOf(include); } }
        public string Path { get { return include; } }
        /// <summary>
        /// Removes the first exact match and saves the project file.
        /// </summary>
        public void Remove() { project.References.Remove(include); project.Save(); }
    }
}
