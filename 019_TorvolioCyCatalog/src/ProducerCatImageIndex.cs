
/*
 * Declares an internal enum whose members take the values 0 (Category) to 4 (Product) in order.
 */
namespace Torvolio.CyCatalog
{
    enum ProducerCatImageIndex
    {
        Category,
        Company,
        Internet,
        Information,
        Product
    }
}
