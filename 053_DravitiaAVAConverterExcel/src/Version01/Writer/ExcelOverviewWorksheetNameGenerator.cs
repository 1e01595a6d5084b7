using System;
using System.Text.RegularExpressions;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    /// <summary>
    /// Offers methods to sanitize data with regard to the way Excel sheets are named
    /// </summary>
    public static class ExcelOverviewWorksheetNameGenerator
    {
        /// <summary>
        /// Returns a valid worksheet name to be used to save the overview sheet of ava project calculation
        /// </summary>
        /// <param name="project">Project containing the project name</param>
        /// <returns></returns>
        public static string GetOverviewWorksheetName(Project project)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            // Names of 30 or more characters are cut to 30, keeping within Excel's 31 character
            // sheet name limit.
            string projectName = string.IsNullOrWhiteSpace(project.ProjectInformation?.Name) ? Resource.ExcelExport_DefaultWorksheetName : project.ProjectInformation.Name.Length >= 30 ? project.ProjectInformation.Name.Substring(0, 30) : project.ProjectInformation.Name;
            // Only letters, German umlauts, digits and spaces survive, which removes all
            // characters Excel forbids in sheet names.
            projectName = Regex.Replace(projectName, "[^ a-zA-ZäöüÄÖÜ0-9]", string.Empty);

            if (string.IsNullOrWhiteSpace(projectName))
            {
                projectName = Resource.ExcelExport_DefaultWorksheetName;
            }

            // Falls back to the default name when the result would clash with another sheet this
            // export adds.
            if (projectName == Resource.ExcelExport_Calculation_SheetName ||
                projectName == Resource.ExcelWriter_ProjectInfo_SheetName ||
                projectName == "Config")
            {
                projectName = Resource.ExcelExport_DefaultWorksheetName;
            }

            return projectName;
        }
    }
}
