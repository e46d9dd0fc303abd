using System;
using System.ComponentModel.DataAnnotations;
using System.Web.Mvc;

namespace Dalraria.Privelix.Models
{
    /// <summary>
    /// Base of every stored entity: a Guid key, a title and the body text, which holds markup.
    /// </summary>
    public abstract class Entity : IEntity
    {
        [Key]
        [HiddenInput(DisplayValue = false)]
        public Guid Id { get; set; }

        [Display(Order = 10, Name = "Заголовок")]
        public string Title { get; set; }

        [AllowHtml]
        [DataType(System.ComponentModel.DataAnnotations.DataType.MultilineText)]
        [Display(Order = 20, Name = "Текст")]
        public string Text { get; set; }
    }
}
