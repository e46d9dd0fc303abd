/*
 * Maps snippets to the Snippets table, adding a name of up to 255 characters that MVC editors keep
 * hidden.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Web.Mvc;

namespace Dalraria.Privelix.Models
{
    [Table("Snippets")]
    public class Snippet : Entity
    {
        [StringLength(255)]
        [HiddenInput(DisplayValue = false)]
        public string Name { get; set; }
    }
}
