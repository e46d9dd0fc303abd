/*
 * Maps widgets to the Widgets table, adding a name of up to 255 characters that MVC editors keep
 * hidden.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Web.Mvc;

namespace Dalraria.Privelix.Models
{
    [Table("Widgets")]
    public class Widget : Entity
    {
        [StringLength(255)]
        [HiddenInput(DisplayValue = false)]
        public string Name { get; set; }
    }
}
