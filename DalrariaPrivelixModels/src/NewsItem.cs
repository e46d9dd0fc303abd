/*
 * Maps news items to the News table. It adds a publish date and a draft flag to the inherited
 * imageable entity, with Russian display labels for generated editors.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Dalraria.Privelix.Models
{
    [Table("News")]
    public class NewsItem : ImageableEntity, IDraftableEntity
    {
        /// <summary>
        /// The Date data type makes templates show and edit only the date part.
        /// </summary>
        [DataType(System.ComponentModel.DataAnnotations.DataType.Date)]
        [Display(Order = 90, Name = "Дата публикации")]
        public DateTime PublishDate
        {
            get;
            set;
        }

        /// <summary>
        /// Display order 100 puts the flag after the publish date (90), and the Draft UI hint picks
        /// a custom editor template.
        /// </summary>
        [Display(Order = 100, Name = "Черновик")]
        [UIHint("Draft")]
        public bool Draft
        {
            get;
            set;
        }

        public NewsItem() : base()
        { }
    }
}
