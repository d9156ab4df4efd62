using System;
using System.IO;
using System.Web;
using System.Web.Caching;

using jalmenia.net.FormDatabase;

namespace jalmenia.net.Web
{
    public partial class FormServer
    {
        /// <summary>
        /// Gets the project from the cache, else loads it from Settings.ProjectPath (relative to the
        /// site's root folder) and caches it. Null for an unknown project.
        /// </summary>
        public IProject GetProject(string projectName)
        {
            string key = "Project_" + projectName;
            IProject project = HttpContext.Current.Cache.Get(key) as IProject;
            if (project == null)
            {
                project = Project.Load(Path.Combine(HttpRuntime.AppDomainAppPath, Settings.ProjectPath), projectName);
                if (project != null)
                {
                    HttpContext.Current.Cache.Insert(key, project, null, DateTime.Now.AddMinutes(60), TimeSpan.Zero,
                        CacheItemPriority.High, new CacheItemRemovedCallback(this.RemovedCallback));
                }
            }
            return project;
        }
    }
}
