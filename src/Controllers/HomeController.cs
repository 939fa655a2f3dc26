/*
 * Looks up a code entered by the user in the "Index" sheet of Tracking.xlsx under ~/Reports and
 * stores the value from column 2 of the matching row in session for the view. "Not Found" is
 * stored first, so a missing input or an unmatched code leaves that text; Session["Input"] is set
 * only when input is given.
 */
using OfficeOpenXml;
using System;
using System.IO;
using System.Web;
using System.Web.Mvc;

namespace Tracking.Controllers
{
    public class HomeController : Controller
    {
        public ActionResult Index(string input)
        {
            if (input == null)
            {
                Session["Result"] = "Not Found";
                return View();
            }

            Session["Result"] = "Not Found";
            var path = Path.Combine(Server.MapPath("~/Reports"), "Tracking.xlsx");
            FileInfo workbookFile = new FileInfo(path);
            using (ExcelPackage package = new ExcelPackage(workbookFile))
            {
                ExcelWorkbook workBook = package.Workbook;
                ExcelWorksheet worksheet = workBook.Worksheets["Index"];
                // Scans column 3 from row 3 to at most row 200, stopping at the first empty cell;
                // codes are compared after trimming both sides, and the first match wins.
                for (int row = 3; row <= 200; row++)
                {
                    if (worksheet.Cells[row, 3].Value == null)
                        break;
                    string Code = worksheet.Cells[row, 3].Value.ToString();
                    if (Code.Trim() == input.Trim())
                    {
                        // An empty column-2 cell on a matched row stores null, not "Not Found".
                        Session["Result"] = worksheet.Cells[row, 2].Value?.ToString();
                        break;
                    }
                }
            }
            Session["Input"] = input;
            return View();
        }
    }
}
