/*
 * Maps pages to the Pages table, storing controller and action names of up to 255 characters.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Web.Mvc;

namespace Dalraria.Privelix.Models
{
    [Table("Pages")]
    public class Page : Entity
    {
        /// <summary>
        /// HiddenInput without display emits a hidden field, so the value survives form posts
        /// unseen.
        /// </summary>
        [StringLength(255)]
        [HiddenInput(DisplayValue = false)]
        public string ControllerName { get; set; }
        [StringLength(255)]
        [HiddenInput(DisplayValue = false)]
        public string ActionName { get; set; }
    }
}
