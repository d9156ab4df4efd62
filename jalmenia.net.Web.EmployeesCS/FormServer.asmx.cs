/*
 * Serves form definitions and employee data as SWF XML strings for a small set of employee forms.
 * GetFormSwf loads a form from a named project. For the three employee forms it fills the
 * lstEmployees list with full names, binds employee 1 with a Language picked from the form name,
 * and points the form's web loader at an operation named GetEmployee. GetValues answers component
 * events: choosing a name in lstEmployees returns that employee's data, and choosing a language in
 * cboLanguage returns the matching language form for the current employee. All three methods share
 * one SampleData instance that GetSampleData reads from Employees.XML and keeps in the ASP.NET
 * cache for 60 minutes. Setting Language on a cached Employee therefore changes the shared object
 * until the entry expires and is reloaded.
 */
using System;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Web.Caching;

using jalmenia.net.Sample;
using jalmenia.net.FormDatabase;

namespace jalmenia.net.Web
{
    public partial class FormServer : System.Web.Services.WebService
    {
        public FormServer()
        {
        }

        #region Web Methods

        /// <summary>
        /// Returns either SWF XML or a plain-text message; every exception is caught and returned
        /// as its message and stack trace, so callers must tell the two apart by content.
        /// </summary>
        [WebMethod()]
        public string GetFormSwf(string projectName, string formName)
        {
            string returnString;

            try
            {
                IProject project = this.GetProject(projectName);
                if (project != null)
                {
                    IForm form = project.GetForm(formName);
                    if (form != null)
                    {
                        // Only Employee, EmployeeD and EmployeeE get data binding; any other form
                        // name goes to default and is serialized with no data object and with
                        // PreserveFormatting set to true.
                        switch (formName)
                        {
                            case ("Employee"):
                            case ("EmployeeD"):
                            case ("EmployeeE"):
                                form.PreserveFormatting = false;
                                Employee employee = null;
                                SampleData sampleData = this.GetSampleData();
                                if (sampleData != null)
                                {
                                    ArrayList employeeList = new ArrayList();
                                    // Names are added in the enumeration order of
                                    // Employees.Values, and that is the order the list shows.
                                    foreach (Employee emp in sampleData.Employees.Values)
                                    {
                                        employeeList.Add(emp.FullName);
                                    }
                                    // The list items are full names, so the value later sent back
                                    // for lstEmployees is a full name, which GetValues matches
                                    // against FullName.
                                    form.SetComponentValue("lstEmployees", "Items", employeeList);
                                    employee = sampleData.GetEmployee(1);
                                }

                                // Without sample data or employee 1 the form goes out without values.
                                if (employee != null)
                                {
                                    // Form-to-language mapping: EmployeeD gives German, EmployeeE
                                    // gives Spanish, and anything else gives English. GetValues
                                    // and GetEmployee repeat this mapping, and the cboLanguage
                                    // branch maps the same three languages back to form names.
                                    if (formName == "EmployeeD")
                                    {
                                        employee.Language = "German";
                                    }
                                    else if (formName == "EmployeeE")
                                    {
                                        employee.Language = "Spanish";
                                    }
                                    else
                                    {
                                        employee.Language = "English";
                                    }
                                }
                                
                                // DataUniqueID is set to "1" even when employee is null, so it
                                // matches employee 1 only when that record exists.
                                form.DataUniqueID = "1";

                                form.WebLoaderEvent.WsdlUrl = Settings.FormServer;
                                form.WebLoaderEvent.Operation = "GetEmployee";
                                // Clearing first means the form ends up with exactly these three
                                // parameters, in the order Constant, Form, Component, even if it
                                // already carried some; GetEmployee likewise takes three
                                // parameters.
                                form.WebLoaderEvent.ClearParameters();
                                form.WebLoaderEvent.AddParameter(WebLoaderParameterType.Constant);
                                form.WebLoaderEvent.AddParameter(WebLoaderParameterType.Form);
                                form.WebLoaderEvent.AddParameter(WebLoaderParameterType.Component);

                                returnString = form.SerializeToSwfXml(employee);
                                break;
                            default:
                                form.PreserveFormatting = true;
                                returnString = form.SerializeToSwfXml(null);
                                break;
                        }
                    }
                    else
                    {
                        returnString = string.Format("can't find Form \"{0}\"", formName);
                    }
                }
                else
                {
                    returnString = string.Format("can't find Project \"{0}\"", projectName);
                }
            }
            catch (Exception ex)
            {
                returnString = string.Format("Message = {0}\nStackTrace = {1}", ex.Message, ex.StackTrace);
            }
            return returnString;
        }

        /// <summary>
        /// Dispatches on componentName; only lstEmployees and cboLanguage produce form output, and
        /// every outcome, including failures, comes back as a string.
        /// </summary>
        [WebMethod()]
        public string GetValues(string formDatabase, string componentName,
            string value, string formName, string dataUniqueID)
        {
            // The project name comes from Settings.ProjectName, not from any argument of this
            // method.
            IProject project = this.GetProject(Settings.ProjectName);
            SampleData sampleData = this.GetSampleData();
            switch (componentName)
            {
                case ("lstEmployees"):
                    if (project != null && sampleData != null)
                    {
                        IForm form = project.GetForm(formName);
                        if (form != null)
                        {
                            // Linear scan comparing value with FullName; the first match wins, so
                            // if two employees share a full name, the one enumerated first is
                            // returned.
                            foreach (Employee employee in sampleData.Employees.Values)
                            {
                                if (value == employee.FullName)
                                {
                                    if (form.Name == "EmployeeD")
                                    {
                                        employee.Language = "German";
                                    }
                                    else if (form.Name == "EmployeeE")
                                    {
                                        employee.Language = "Spanish";
                                    }
                                    else
                                    {
                                        employee.Language = "English";
                                    }
                                    // Storing the employee's ID as DataUniqueID lets a later
                                    // cboLanguage call find the same employee again, because that
                                    // branch parses dataUniqueID back into an ID.
                                    form.DataUniqueID = employee.EmployeeID.ToString();
                                    return form.SerializeDataSourceToSwfXml(employee);
                                }
                            }
                            // Reached when no employee's FullName equals value exactly.
                            return "No component the the Name fount";
                        }
                        else
                        {
                            return "form == null";
                        }
                    }
                    else
                    {
                        return "project == null + database == null";
                    }
                case ("cboLanguage"):
                    if (project != null && sampleData != null)
                    {
                        IForm form = null;
                        // Any value other than English, Spanish or German leaves form null, which
                        // leads to the message about the form not being in the FormDatabase.
                        switch (value)
                        {
                            case ("English"):
                                form = project.GetForm("Employee");
                                break;
                            case ("Spanish"):
                                form = project.GetForm("EmployeeE");
                                break;
                            case ("German"):
                                form = project.GetForm("EmployeeD");
                                break;
                        }
                        if (form != null)
                        {
                            // The name list is set again because the language form selected here
                            // is a different form from the one that was filled earlier.
                            ArrayList employeeList = new ArrayList();
                            foreach (Employee emp in sampleData.Employees.Values)
                            {
                                employeeList.Add(emp.FullName);
                            }
                            form.SetComponentValue("lstEmployees", "Items", employeeList);

                            // int.Parse throws on an empty or non-numeric dataUniqueID, and with
                            // no try/catch in this method, that exception leaves the web method.
                            Employee employee = sampleData.GetEmployee(int.Parse(dataUniqueID));
                            if (employee != null)
                            {
                                form.DataUniqueID = dataUniqueID;
                                if (form.Name == "EmployeeD")
                                {
                                    employee.Language = "German";
                                }
                                else if (form.Name == "EmployeeE")
                                {
                                    employee.Language = "Spanish";
                                }
                                else
                                {
                                    employee.Language = "English";
                                }
                                return form.SerializeToSwfXml(employee);
                            }
                            else
                            {
                                // When no employee has that ID, the form is still serialized with
                                // a null data object and keeps its existing DataUniqueID.
                                return form.SerializeToSwfXml(employee);
                            }
                        }
                        else
                        {
                            return string.Format("The form for the Language {0}\nis not in the FormDatabase", value);
                        }
                    }
                    else
                    {
                        return "project == null and sampleData == null";
                    }
                default:
                    // Unrecognised components get their name and value echoed back as text.
                    return string.Format("componentName = {0}\nvalue = {1}", componentName, value);
            }
        }

        /// <summary>
        /// Has the operation name and parameter count set on the web loader in GetFormSwf; returns
        /// one employee's data for the given form and ID, or a message.
        /// </summary>
        [WebMethod()]
        public string GetEmployee(string databaseName, string formName, string dataUniqueID)
        {
            try
            {
                IProject project = this.GetProject(Settings.ProjectName);
                if (project != null)
                {
                    IForm form = project.GetForm(formName);
                    if (form != null)
                    {
                        // Forms other than the three employee forms break out of the switch and
                        // end at the "Could not execute method" return.
                        switch (formName)
                        {
                            case ("Employee"):
                            case ("EmployeeD"):
                            case ("EmployeeE"):
                                form.PreserveFormatting = false;
                                Employee employee = null;
                                SampleData sampleData = this.GetSampleData();
                                if (sampleData != null)
                                {
                                    // Convert.ToInt32 turns a null dataUniqueID into 0 and throws
                                    // on non-numeric text; such an exception is caught below and
                                    // returned as text.
                                    employee = sampleData.GetEmployee(Convert.ToInt32(dataUniqueID));
                                    if (employee != null)
                                    {
                                        if (formName == "EmployeeD")
                                        {
                                            employee.Language = "German";
                                        }
                                        else if (formName == "EmployeeE")
                                        {
                                            employee.Language = "Spanish";
                                        }
                                        else
                                        {
                                            employee.Language = "English";
                                        }
                                        return form.SerializeDataSourceToSwfXml(employee);
                                    }
                                    else
                                    {
                                        return string.Format("Employee with ID {0} could not be found", dataUniqueID);
                                    }
                                }
                                else
                                {
                                    return "There is not Sample Data";
                                }
                            default:
                                break;
                        }
                    }
                    else
                    {
                        return string.Format("can't find Form \"{0}\"\rin database \"{1}\"", formName, databaseName);
                    }
                }
                else
                {
                    return string.Format("can't find Project \"{0}\"", databaseName);
                }
            }
            catch (Exception ex)
            {
                return string.Format("Message = {0}\nStackTrace = {1}", ex.Message, ex.StackTrace);
            }
            return "Could not execute method";
        }

        #endregion

        #region private methods

        /// <summary>
        /// Returns the shared SampleData from the cache or, on a miss, loads it from Employees.XML
        /// under ~/write and caches it; it returns null when the file is absent or anything throws.
        /// </summary>
        private SampleData GetSampleData()
        {
            try
            {
                string path = this.Server.MapPath("~/write");
                SampleData sampleData = null;
                try
                {
                    // A failure while reading the cache is ignored, leaving sampleData null so
                    // that the code falls through to reloading from the file.
                    sampleData = HttpContext.Current.Cache.Get("SampleData") as SampleData;
                }
                catch
                {
                }
                if (sampleData != null)
                {
                    return sampleData;
                }
                else
                {
                    FileInfo file = new FileInfo(path + "\\Employees.XML");
                    if (file.Exists)
                    {
                        sampleData = new SampleData();
                        sampleData.ReadEmployees(file.FullName);
                        CacheItemRemovedCallback onRemove = new CacheItemRemovedCallback(this.RemovedCallback);
                        // Absolute expiry 60 minutes after loading, with TimeSpan.Zero meaning no
                        // sliding expiry; after removal, the next call reloads the file, and any
                        // Language values set on the old objects are lost.
                        HttpContext.Current.Cache.Insert("SampleData", sampleData, null, DateTime.Now.AddMinutes(60), TimeSpan.Zero,
                            CacheItemPriority.High, onRemove);
                        return sampleData;
                    }
                    else
                    {
                        return null;
                    }
                }
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Called by the cache when the SampleData entry is removed for any reason; the reason is
        /// not checked, and the value is disposed only if it implements IDisposable.
        /// </summary>
        public void RemovedCallback(string key, object value, CacheItemRemovedReason cacheItemRemovedReason)
        {
            if (value is System.IDisposable)
            {
                IDisposable disposable = (IDisposable)value;
                disposable.Dispose();
                disposable = null;
            }
        }
        #endregion
    }
}
